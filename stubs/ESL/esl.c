/*
 * Stand-in for the shelf-label device's library ESL.dll (002_WTrgP/src/ESLUred.vb, screens
 * a-zal-elek-labeli and a-razl-elek-labeli). It exports OPT, CPT and INS with ESLUred's argument
 * types and talks to no network: the device's address is only logged. Each call, its arguments and
 * its answer are appended to the file named by the environment variable ESL_LOG (no log without it).
 * OPT opens unit n, CPT closes it; a call on a unit that is not open answers 0, any other 1.
 * INS(n, id, b..g, h): with id 0 a command to the device itself (h the antenna), otherwise label id
 * gets the six digit places b..g of the price (thousands to hundredths, 15 a blank place, the
 * decimal point after e) in sector h; for those the log has a line "label <id> got <price>".
 */
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>

#define UNITS 32

static int open_units[UNITS];
static int open_count;

static void log_line(const char *fmt, ...)
{
    const char *name = getenv("ESL_LOG");
    FILE *f;
    va_list ap;

    if (name == NULL || *name == '\0')
        return;
    f = fopen(name, "a");
    if (f == NULL)
        return;
    va_start(ap, fmt);
    vfprintf(f, fmt, ap);
    va_end(ap);
    fclose(f);
}

static int unit_index(int n)
{
    int i;

    for (i = 0; i < open_count; i++)
        if (open_units[i] == n)
            return i;
    return -1;
}

int OPT(int n, const char *ip, int pn)
{
    int answer = 1;

    if (unit_index(n) < 0) {
        if (open_count < UNITS)
            open_units[open_count++] = n;
        else
            answer = 0;
    }
    log_line("OPT %d %s %d -> %d\n", n, ip ? ip : "", pn, answer);
    return answer;
}

int CPT(int n, const char *ip, int pn)
{
    int i = unit_index(n);
    int answer = 0;

    if (i >= 0) {
        open_units[i] = open_units[--open_count];
        answer = 1;
    }
    log_line("CPT %d %s %d -> %d\n", n, ip ? ip : "", pn, answer);
    return answer;
}

/* One digit place as the device shows it: 15 is a blank place. */
static const char *place(int d)
{
    static const char *shown[] = { "0", "1", "2", "3", "4", "5", "6", "7", "8", "9" };

    if (d >= 0 && d <= 9)
        return shown[d];
    return d == 15 ? "" : "?";
}

int INS(int n, int id, int b, int c, int d, int e, int f, int g, int h)
{
    int answer = unit_index(n) >= 0 ? 1 : 0;

    log_line("INS %d %d %d %d %d %d %d %d %d -> %d\n", n, id, b, c, d, e, f, g, h, answer);
    if (answer == 1 && id != 0)
        log_line("label %d got %s%s%s%s.%s%s (sector %d)\n", id,
                 place(b), place(c), place(d), place(e), place(f), place(g), h);
    return answer;
}
