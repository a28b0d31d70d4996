/* Stand-in for kernel32.dll: CreateSymbolicLink makes a symbolic link at the literal link path.
   A target under \\?\GLOBALROOT\ is mapped into the STANDIN_MACHINE folder's GLOBALROOT/.
   See README.md. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

/* UTF-16 text to UTF-8, with backslashes turned into slashes when slashes is set. */
static void to_utf8(const unsigned short *in, char *out, size_t size, int slashes)
{
    size_t n = 0;
    for (; *in && n + 4 < size; in++) {
        unsigned int c = *in;
        if (c >= 0xD800 && c < 0xDC00 && in[1] >= 0xDC00 && in[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++in - 0xDC00);
        if (c == '\\' && slashes) c = '/';
        if (c < 0x80) out[n++] = (char)c;
        else if (c < 0x800) { out[n++] = 0xC0 | c >> 6; out[n++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { out[n++] = 0xE0 | c >> 12; out[n++] = 0x80 | (c >> 6 & 0x3F); out[n++] = 0x80 | (c & 0x3F); }
        else { out[n++] = 0xF0 | c >> 18; out[n++] = 0x80 | (c >> 12 & 0x3F); out[n++] = 0x80 | (c >> 6 & 0x3F); out[n++] = 0x80 | (c & 0x3F); }
    }
    out[n] = 0;
}

int CreateSymbolicLink(const unsigned short *lpSymLinkFileName, const unsigned short *lpTargetFileName, unsigned int dwFlags)
{
    static const char prefix[] = "//?/GLOBALROOT/";
    char link[4096], target[4096], mapped[8192];
    (void)dwFlags;
    to_utf8(lpSymLinkFileName, link, sizeof link, 0);
    to_utf8(lpTargetFileName, target, sizeof target, 1);
    if (strncmp(target, prefix, sizeof prefix - 1) == 0) {
        snprintf(mapped, sizeof mapped, "%s/GLOBALROOT/%s", getenv("STANDIN_MACHINE"), target + sizeof prefix - 1);
        return symlink(mapped, link) == 0;
    }
    return symlink(target, link) == 0;
}
