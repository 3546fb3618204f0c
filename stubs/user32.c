/* Stand-in for the Windows user32.dll: MessageBoxW writes its caption and text to standard error. */
#include <iconv.h>
#include <stdint.h>
#include <stdio.h>

static void put(const uint16_t *s)
{
    size_t in = 0;
    while (s[in]) in++;
    in *= 2;
    char buf[2 * in + 1], *p = (char *)s, *out = buf;
    size_t left = sizeof buf;
    iconv_t cd = iconv_open("UTF-8", "UTF-16LE");
    iconv(cd, &p, &in, &out, &left);
    iconv_close(cd);
    fprintf(stderr, "%.*s\n", (int)(out - buf), buf);
}

int MessageBoxW(void *owner, const uint16_t *text, const uint16_t *caption, unsigned type)
{
    put(caption);
    put(text);
    return 1; /* IDOK */
}
