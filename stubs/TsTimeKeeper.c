/*
 * Stand-in for TsTimeKeeper.exe, the external MPEG-TS time stamp fixer that
 * TsTimeKeeperGUI runs as:  TsTimeKeeper.exe "<source>" "<output>"
 * The real program rewrites PCR/PTS/DTS time stamps and is not available here.
 * This stand-in copies the source to the output and reports its progress on
 * stdout in the form that Form1 reads; errors go to stderr with exit code 1.
 * A backslash in a path is taken as a folder separator.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

#define STEPS 40
#define STEP_USEC 20000

static void print_time(const char *label)
{
    time_t now = time(NULL);
    struct tm *t = localtime(&now);
    printf("%s %02d:%02d:%02d\r\n", label, t->tm_hour, t->tm_min, t->tm_sec);
}

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

/* Reads in (and writes to out unless it is NULL) in STEPS paced steps,
 * printing "<label> NNN%" + CR after each step and CR LF at the end. */
static int pass(FILE *in, FILE *out, long size, const char *label)
{
    static char buf[65536];
    long done = 0;
    int step;

    for (step = 1; step <= STEPS; step++) {
        long goal = size * step / STEPS;
        while (done < goal) {
            size_t want = goal - done < (long)sizeof buf ? (size_t)(goal - done) : sizeof buf;
            size_t got = fread(buf, 1, want, in);
            if (got == 0)
                return -1;
            if (out && fwrite(buf, 1, got, out) != got)
                return -2;
            done += got;
        }
        printf("%s %3ld%%\r", label, size ? done * 100 / size : 100);
        usleep(STEP_USEC);
    }
    printf("\n");
    return 0;
}

int main(int argc, char **argv)
{
    FILE *in, *out;
    char *src, *dst;
    long size;

    setvbuf(stdout, NULL, _IONBF, 0);
    if (argc < 3) {
        fprintf(stderr, "使い方: TsTimeKeeper.exe \"入力ファイル\" \"出力ファイル\"\r\n");
        return 1;
    }
    src = unix_path(argv[1]);
    dst = unix_path(argv[2]);

    print_time("開始時刻");

    in = fopen(src, "rb");
    if (!in || fseek(in, 0, SEEK_END) != 0 || (size = ftell(in)) < 0) {
        fprintf(stderr, "入力ファイルを読めません: %s\r\n", argv[1]);
        return 1;
    }
    rewind(in);
    if (pass(in, NULL, size, "PAT,PMT,GOP,PCR 検索中") != 0) {
        fprintf(stderr, "入力ファイルを読めません: %s\r\n", argv[1]);
        return 1;
    }

    out = fopen(dst, "wb");
    rewind(in);
    if (!out || pass(in, out, size, "PCR,PTS,DTS 更新中") != 0 || fclose(out) != 0) {
        fprintf(stderr, "出力ファイルを書けません: %s\r\n", argv[2]);
        return 1;
    }
    fclose(in);

    printf("PCR,PTS,DTS 更新完了\r\n");
    print_time("終了時刻");
    return 0;
}
