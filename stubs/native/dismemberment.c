/* Stand-in for the game plug-in DismembermentASI.asi (Windows-only, loaded into the game process),
 * built as DismembermentASI.asi beside App.dll so that Mono answers the mod's
 * `DllImport("DismembermentASI.asi")` lines (AddBoneDraw, RemoveBoneDraw).
 * The plug-in hides bones of a ped from drawing: AddBoneDraw(ped, boneStart, boneEnd) marks the
 * bone range of that ped as hidden, RemoveBoneDraw(ped) shows the whole ped again. The stand-in
 * keeps which bone ranges of which ped are hidden (GetHiddenBoneCount/IsBoneHidden let a test read
 * them back) and prints each call to stdout. */
#include <stdio.h>

#define MAX_RANGES 1024

typedef struct {
    int ped;
    int boneStart;
    int boneEnd;
} BoneRange;

static BoneRange ranges[MAX_RANGES];
static int rangeCount = 0;

void AddBoneDraw(int ped, int boneStart, int boneEnd) {
    int i;
    printf("AddBoneDraw(%d, %d, %d)\n", ped, boneStart, boneEnd);
    fflush(stdout);
    for (i = 0; i < rangeCount; i++)
        if (ranges[i].ped == ped && ranges[i].boneStart == boneStart && ranges[i].boneEnd == boneEnd) return;
    if (rangeCount == MAX_RANGES) return;
    ranges[rangeCount].ped = ped;
    ranges[rangeCount].boneStart = boneStart;
    ranges[rangeCount].boneEnd = boneEnd;
    rangeCount++;
}

void RemoveBoneDraw(int ped) {
    int i, kept = 0;
    printf("RemoveBoneDraw(%d)\n", ped);
    fflush(stdout);
    for (i = 0; i < rangeCount; i++)
        if (ranges[i].ped != ped) ranges[kept++] = ranges[i];
    rangeCount = kept;
}

/* How many bone ranges of the ped are hidden. */
int GetHiddenBoneCount(int ped) {
    int i, n = 0;
    for (i = 0; i < rangeCount; i++)
        if (ranges[i].ped == ped) n++;
    return n;
}

/* 1 when the bone is the start or the end of a hidden range of the ped. */
int IsBoneHidden(int ped, int bone) {
    int i;
    for (i = 0; i < rangeCount; i++)
        if (ranges[i].ped == ped && (ranges[i].boneStart == bone || ranges[i].boneEnd == bone)) return 1;
    return 0;
}
