Imports System.Text
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports GTA.Math


Namespace IniStorage
    ''' <summary>
    ''' Handles INIs
    ''' </summary>
    Partial Public Class IniFile

        ''' <summary>
        ''' Holds the file path; it is untyped, so every use converts it with CStr.
        ''' </summary>
        Private saveLocation
        ''' <summary>
        ''' Names of keys read so far, stored without their section. SaveFile keeps only lines for
        ''' these names.
        ''' </summary>
        Public TouchedKeys As New List(Of String)

#Region "WinAPI"
        ''' <summary>
        ''' The size argument is the buffer's capacity in characters; the API cuts longer values to
        ''' fit.
        ''' </summary>
        Private Declare Auto Function GetPrivateProfileString Lib "Kernel32" (ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal retVal As StringBuilder, ByVal size As Integer, ByVal filePath As String) As Integer
        Private Declare Auto Function WritePrivateProfileString Lib "Kernel32" (ByVal section As String, ByVal key As String, ByVal value As String, ByVal filePath As String) As Integer

        ''' <summary>
        ''' Reads the raw text of a key, or the default when the key is missing.
        ''' </summary>
        Public Function GetIniString(ByVal key As String, ByVal section As String, ByVal value As String) As String
            Dim buffer As New StringBuilder(2048)
            GetPrivateProfileString(section, key, value, buffer, buffer.Capacity, CStr(saveLocation))
            Return buffer.ToString()
        End Function

        ''' <summary>
        ''' Writes the raw text of a key, creating the section and key when missing.
        ''' </summary>
        Public Sub WriteIniString(ByVal key As String, ByVal section As String, ByVal value As String)
            WritePrivateProfileString(section, key, value, CStr(saveLocation))
        End Sub
#End Region

        ''' <summary>
        ''' Writes a color as "A;R;G;B", the form ReadColor expects.
        ''' </summary>
        Public Sub WriteIniColor(ByVal key As String, ByVal section As String, ByVal value As Color)
            WriteIniString(key, section, value.A & ";" & value.R & ";" & value.G & ";" & value.B)
        End Sub

        ''' <summary>
        ''' Writes a string, the form ReadString and ReadInt read back.
        ''' </summary>
        Public Sub WriteString(ByVal key As String, ByVal section As String, ByVal value As String)
            WriteIniString(key, section, value)
        End Sub

        ''' <summary>
        ''' Writes a bool as "True"/"False", the form ReadBool expects.
        ''' </summary>
        Public Sub WriteBool(ByVal key As String, ByVal section As String, ByVal value As Boolean)
            WriteIniString(key, section, CStr(value))
        End Sub

        ''' <summary>
        ''' Opens the ini at the given path, or at the default location.
        ''' </summary>
        ''' <param name="path">The file to use</param>
        ''' <param name="folder">The folder to use if no file is given</param>
        Public Sub New(Optional ByVal path As String = "", Optional ByVal folder As String = "")
            If path <> "" Then
                saveLocation = path
            Else
                saveLocation = Game.Animation.IniPath
                ' An empty IniPath falls back to a file named after the product.
                If CStr(saveLocation) = "" Then
                    saveLocation = GetOutPut(folder)
                End If
            End If

            ' Fails construction rather than letting later reads and writes hit a missing file.
            If Not FileExist() Then
                Throw New Exception("Could not create the settings file: " & CStr(saveLocation))
            End If
        End Sub

        Private Function GetOutPut(Optional ByVal Path As String = "") As String
            Dim ActualOutput As String
            Try
                Dim fileName As String = Application.ProductName & ".ini"
                If Path.Trim() <> "" Then
                    ' The folder is joined by plain concatenation, so it must end with a
                    ' separator. For example, "scripts\" gives "scripts\<ProductName>.ini";
                    ' without the backslash the name is glued onto the folder.
                    ActualOutput = Path & fileName
                Else
                    ActualOutput = IO.Path.GetTempPath() & fileName
                End If
            Catch ex As Exception
                ' A relative name resolves against the process working directory.
                ActualOutput = "settings.ini"
            End Try
            Return ActualOutput
        End Function

        ''' <summary>
        ''' Reads a Vector3
        ''' </summary>
        ''' <param name="key">The key to look for</param>
        ''' <param name="section">Section of the file</param>
        ''' <param name="value">The default value (if the key isn't found)</param>
        ''' <returns></returns>
        Public Function ReadVector3(ByVal key As String, ByVal section As String, ByVal value As Vector3, Optional defaultIfNotFound As Boolean = True) As Vector3
            Dim dString As String = Trim(GetIniString(key, section, ""))
            Dim varz As Vector3 = value

            If Not TouchedKeys.Contains(key) Then TouchedKeys.Add(key)

            ' Detects the decimal separator of the current culture
            WriteIniString("DecimalSeparator", "Settings", CStr(0.1))

            ' CStr(0.1) follows the current culture, so the entry written just above reads back as
            ' "0,1" or "0.1". Under a comma culture, "1.5;2;3" becomes "1,5;2;3" before CSng
            ' parses it.
            If dString <> "" Then
                Dim separatorTest As String = GetIniString("DecimalSeparator", "Settings", "")
                If separatorTest.Contains(",") Then
                    dString = dString.Replace(".", ",")
                ElseIf separatorTest.Contains(".") Then
                    dString = dString.Replace(",", ".")
                End If

                Dim subvals() As String = dString.Split(";"c)
                ' Any other part count, or a part CSng rejects, returns the default. A malformed
                ' value is not rewritten.
                If subvals.Count = 3 Then
                    Try
                        varz = New Vector3(CSng(subvals(0)), CSng(subvals(1)), CSng(subvals(2)))
                    Catch
                    End Try
                End If
            ElseIf defaultIfNotFound Then
                WriteVector3(key, section, value)
            End If

            Return varz
        End Function

        ''' <summary>
        ''' Writes a Vector3
        ''' </summary>
        ''' <param name="key">The key to write</param>
        ''' <param name="section">Section of the file</param>
        ''' <param name="value">The value to write</param>
        Public Sub WriteVector3(ByVal key As String, ByVal section As String, ByVal value As Vector3)
            Dim st As String
            ' The numbers are formatted in the current culture. Semicolons keep decimal commas
            ' apart from the separators, e.g. "1,5;2;3".
            st = value.X & ";" & value.Y & ";" & value.Z
            WriteIniString(key, section, st)
        End Sub

        ''' <summary>
        ''' Gets a bool
        ''' </summary>
        ''' <param name="key">The key to look for</param>
        ''' <param name="section">Section of the file</param>
        ''' <param name="value">The default value (if the key isn't found)</param>
        ''' <returns></returns>
        Public Function ReadBool(ByVal key As String, ByVal section As String, ByVal value As Boolean, Optional defaultIfNotFound As Boolean = True) As Boolean
            Dim dString As String = Trim(GetIniString(key, section, ""))
            ' Only the exact text "True" or "true" counts as true; "TRUE", "1" or "yes" read as
            ' False.
            Dim endresult As Boolean = (dString = "True" OrElse dString = "true")

            If Not TouchedKeys.Contains(key) Then TouchedKeys.Add(key)

            ' A missing key returns the given default; only writing it depends on defaultIfNotFound.
            If dString = "" Then
                If defaultIfNotFound Then WriteIniString(key, section, CStr(value))
                Return value
            End If

            Return endresult
        End Function

        ''' <summary>
        ''' Gets a string
        ''' </summary>
        ''' <param name="key">The key to look for</param>
        ''' <param name="section">Section of the file</param>
        ''' <param name="value">The default value (if the key isn't found)</param>
        ''' <returns></returns>
        Public Function ReadString(ByVal key As String, ByVal section As String, ByVal value As String, Optional defaultIfNotFound As Boolean = True) As String
            Dim dString As String = GetIniString(key, section, "")

            If Not TouchedKeys.Contains(key) Then TouchedKeys.Add(key)

            ' An empty value counts as missing. The default is returned either way; only writing
            ' it depends on defaultIfNotFound.
            If dString = "" Then
                dString = value
                If defaultIfNotFound Then
                    WriteIniString(key, section, value)
                    Return value
                End If
            End If

            Return dString
        End Function

        ''' <summary>
        ''' Gets a key
        ''' </summary>
        ''' <param name="key">The key to look for</param>
        ''' <param name="section">Section of the file</param>
        ''' <param name="value">The default value (if the key isn't found)</param>
        ''' <returns></returns>
        Public Function ReadKeys(ByVal key As String, ByVal section As String, ByVal value As Keys, Optional defaultIfNotFound As Boolean = True) As Keys
            Dim endresult As Keys
            Dim dString As String = GetIniString(key, section, "")

            If Not TouchedKeys.Contains(key) Then TouchedKeys.Add(key)

            ' With defaultIfNotFound False, an empty string makes Enum.Parse throw, which also
            ' ends at the default. Names must match case exactly.
            If defaultIfNotFound AndAlso dString = "" Then
                WriteIniString(key, section, value.ToString())
                endresult = value
            Else
                Try
                    endresult = CType([Enum].Parse(GetType(Keys), dString, False), Keys)
                Catch
                    endresult = value
                End Try
            End If
            Return endresult
        End Function

        ''' <summary>
        ''' Gets a double
        ''' </summary>
        ''' <param name="key">The key to look for</param>
        ''' <param name="section">Section of the file</param>
        ''' <param name="value">The default value (if the key isn't found)</param>
        ''' <returns></returns>
        Public Function ReadDouble(ByVal key As String, ByVal section As String, ByVal value As Double, Optional defaultIfNotFound As Boolean = True) As Double
            Dim dString As String = GetIniString(key, section, "")

            If Not TouchedKeys.Contains(key) Then TouchedKeys.Add(key)

            If defaultIfNotFound AndAlso dString = "" Then
                WriteIniString(key, section, CStr(value))
                Return value
            End If

            ' Detects the decimal separator of the current culture
            WriteIniString("DecimalSeparator", "Settings", CStr(0.1))
            Dim separatorTest As String = GetIniString("DecimalSeparator", "Settings", "")
            If separatorTest.Contains(",") Then
                dString = dString.Replace(".", ",")
            ElseIf separatorTest.Contains(".") Then
                dString = dString.Replace(",", ".")
            End If

            Dim endret As Double
            ' The parse is tried in the current culture, then with ".", then with ",". Under a "."
            ' culture, "2,5" has already become "2.5" and reads as 2.5. A missing key with
            ' defaultIfNotFound False fails all three and returns the default.
            If Not Double.TryParse(dString, endret) Then
                dString = dString.Replace(",", ".")
                If Not Double.TryParse(dString, endret) Then
                    dString = dString.Replace(".", ",")
                    If Not Double.TryParse(dString, endret) Then
                        endret = value
                    End If
                End If
            End If
            Return endret
        End Function

        ''' <summary>
        ''' Gets an Integer
        ''' </summary>
        ''' <param name="key">The key to look for</param>
        ''' <param name="section">Section of the file</param>
        ''' <param name="value">The default value (if the key isn't found)</param>
        ''' <returns></returns>
        Public Function ReadInt(ByVal key As String, ByVal section As String, ByVal value As Integer, Optional defaultIfNotFound As Boolean = True) As Integer
            Dim dString As String = GetIniString(key, section, "")

            If Not TouchedKeys.Contains(key) Then TouchedKeys.Add(key)

            ' No early return here: the empty text fails the integer parse and falls back to the
            ' default. Decimal text such as "2.5" also yields the default.
            If defaultIfNotFound AndAlso dString = "" Then
                WriteIniString(key, section, CStr(value))
            End If

            Dim tempdstring As Double
            Try
                Dim tempstring As String = dString
                Dim st As Boolean = Integer.TryParse(tempstring, tempdstring)

                If Not st Then
                    Throw New Exception("Invalid integer value")
                End If
            Catch
                tempdstring = value
            End Try

            Return CInt(tempdstring)
        End Function

        ''' <summary>
        ''' Gets a color
        ''' </summary>
        ''' <param name="key">The key to look for</param>
        ''' <param name="section">Section of the file</param>
        ''' <param name="value">The default value (if the key isn't found)</param>
        ''' <returns></returns>
        Public Function ReadColor(ByVal key As String, ByVal section As String, ByVal value As Color, Optional defaultIfNotFound As Boolean = True) As Color
            Dim dString As String = GetIniString(key, section, "")

            If Not TouchedKeys.Contains(key) Then TouchedKeys.Add(key)

            If defaultIfNotFound AndAlso dString = "" Then
                WriteIniColor(key, section, value)
            End If

            Dim varz As Color = value
            Dim subvals() As String = dString.Split(";"c)
            ' Expects "A;R;G;B" in Color.FromArgb order, e.g. "255;0;128;255". A part outside
            ' 0–255 makes FromArgb throw and keeps the default.
            If subvals.Count = 4 Then
                Try
                    varz = Color.FromArgb(CInt(subvals(0)), CInt(subvals(1)), CInt(subvals(2)), CInt(subvals(3)))
                Catch
                End Try
            End If
            Return varz
        End Function

        ''' <summary>
        ''' Rewrites the file, keeping the section headers and the keys that were read.
        ''' </summary>
        Public Sub SaveFile()
            ' With nothing read, the file is left alone; otherwise every key line would be
            ' dropped.
            If TouchedKeys.Count = 0 Then Return

            Dim reader As StreamReader = Nothing
            Dim lines As New List(Of String)
            Dim failed As Boolean = False

            Try
                reader = New StreamReader(CStr(saveLocation))
                Do While Not reader.EndOfStream
                    ' Lines are trimmed, so indentation is lost. Blank and comment lines match no
                    ' key and are dropped.
                    Dim line As String = reader.ReadLine().Trim()
                    ' Section headers are always kept, even when none of their keys survive.
                    Dim keep As Boolean = line.StartsWith("[")
                    If Not keep Then
                        For Each touchedKey As String In TouchedKeys
                            ' Matching is by name only, across all sections. "Key = x", with a
                            ' space before "=", does not match and is dropped.
                            If line.StartsWith(touchedKey & "=") Then
                                keep = True
                                Exit For
                            End If
                        Next
                    End If
                    If keep Then
                        lines.Add(line)
                    End If
                Loop
            Catch ex As Exception
                failed = True
            End Try

            ' Also covers reader being Nothing when opening the file failed.
            Try
                reader.Close()
                reader.Dispose()
            Catch ex As Exception
            End Try

            ' On a read failure the file is left as it was instead of being overwritten with a
            ' partial list.
            If failed Then Return

            Dim writer As StreamWriter = Nothing
            Try
                writer = New StreamWriter(CStr(saveLocation))
                For Each line As String In lines
                    writer.WriteLine(line)
                Next
                ' Raising here routes the success path into the Catch, so flush and close run on
                ' every path.
                Throw New Exception("Done")
            Catch ex As Exception
                Try
                    ' writer is Nothing if the file could not be opened; the inner Try absorbs
                    ' that.
                    writer.Flush()
                    writer.Close()
                Catch ex2 As Exception
                End Try
            End Try
        End Sub

#Region "Don't Touch"
        ''' <summary>
        ''' Creates the file (and its folder) if it is missing; returns true if the file exists.
        ''' </summary>
        Private Function FileExist() As Boolean
            If Not File.Exists(CStr(saveLocation)) Then
                Try
                    ' For a bare file name the folder is empty and CreateDirectory throws. That
                    ' error is swallowed and File.Create still runs.
                    Dim folder As String = Path.GetDirectoryName(CStr(saveLocation))
                    If Not Directory.Exists(folder) Then
                        Directory.CreateDirectory(folder)
                    End If
                Catch ex As Exception
                End Try
                ' Close releases the handle so the profile API can open the file.
                File.Create(CStr(saveLocation)).Close()
            End If
            Return File.Exists(CStr(saveLocation))
        End Function
#End Region
    End Class
End Namespace
