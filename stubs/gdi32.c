/*
 * Stand-in for gdi32.dll (SelectObject, GetTextMetrics, DeleteObject, BitBlt) under Mono on Linux.
 *
 * Under Mono, Graphics.GetHdc() hands over libgdiplus' GpGraphics pointer and Font.ToHfont()
 * hands over the Font's own GpFont pointer (not a copy), so an "hdc" and an "hfont" here are
 * libgdiplus objects and the metrics come from libgdiplus' flat API.
 *
 * GetTextMetrics fills the ANSI layout (TEXTMETRICA): Mono marshals CharSet.Auto as ANSI on
 * Linux, so the four character fields are one byte each and the structure is 56 bytes.
 */
#include <math.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>

typedef int GpStatus;                     /* 0 = Ok */
typedef void GpGraphics, GpFont, GpFontFamily, GpStringFormat;
typedef struct { float x, y, w, h; } RectF;

/* libgdiplus flat API (libgdiplus.so.0, the instance Mono's System.Drawing already loaded) */
GpStatus GdipGetFontHeight(const GpFont *font, const GpGraphics *graphics, float *height);
GpStatus GdipGetFontHeightGivenDPI(const GpFont *font, float dpi, float *height);
GpStatus GdipGetFontUnit(GpFont *font, int *unit);
GpStatus GdipGetFontStyle(GpFont *font, int *style);
GpStatus GdipGetFamily(GpFont *font, GpFontFamily **family);
GpStatus GdipDeleteFontFamily(GpFontFamily *family);
GpStatus GdipGetEmHeight(const GpFontFamily *family, int style, uint16_t *value);
GpStatus GdipGetCellAscent(const GpFontFamily *family, int style, uint16_t *value);
GpStatus GdipGetCellDescent(const GpFontFamily *family, int style, uint16_t *value);
GpStatus GdipGetLineSpacing(const GpFontFamily *family, int style, uint16_t *value);
GpStatus GdipStringFormatGetGenericTypographic(GpStringFormat **format);
GpStatus GdipMeasureString(GpGraphics *graphics, const uint16_t *string, int length,
                           const GpFont *font, const RectF *layoutRect,
                           const GpStringFormat *format, RectF *boundingBox,
                           int *codepointsFitted, int *linesFilled);
GpStatus GdipCreateFromHDC(void *hdc, GpGraphics **graphics);
GpStatus GdipDeleteGraphics(GpGraphics *graphics);
GpStatus GdipDrawImageRectRectI(GpGraphics *graphics, void *image, int dstx, int dsty,
                                int dstwidth, int dstheight, int srcx, int srcy, int srcwidth,
                                int srcheight, int srcUnit, const void *imageAttributes,
                                void *callback, void *callbackData);

enum { FontStyleBold = 1, FontStyleItalic = 2, FontStyleUnderline = 4, FontStyleStrikeout = 8 };
enum { UnitWorld = 0, UnitPixel = 2 };
enum { FW_NORMAL = 400, FW_BOLD = 700, TMPF_FIXED_PITCH = 0x01 /* set when NOT fixed pitch */ };

typedef struct {
    int32_t tmHeight, tmAscent, tmDescent, tmInternalLeading, tmExternalLeading;
    int32_t tmAveCharWidth, tmMaxCharWidth, tmWeight, tmOverhang;
    int32_t tmDigitizedAspectX, tmDigitizedAspectY;
    unsigned char tmFirstChar, tmLastChar, tmDefaultChar, tmBreakChar;
    unsigned char tmItalic, tmUnderlined, tmStruckOut, tmPitchAndFamily, tmCharSet;
} TEXTMETRICA;

/* The font selected into each device context: a short list of (hdc, hfont) pairs. */
typedef struct Selection { void *hdc, *hfont; struct Selection *next; } Selection;
static Selection *selections;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static Selection **find_selection(void *hdc)
{
    Selection **s = &selections;
    while (*s && (*s)->hdc != hdc) s = &(*s)->next;
    return s;
}

/* Records hgdiobj as the font of hdc and returns the one it replaces (NULL when none was
 * selected). Selecting NULL forgets the hdc, which is what restoring "no previous font" means. */
void *SelectObject(void *hdc, void *hgdiobj)
{
    void *previous = NULL;
    if (!hdc) return NULL;
    pthread_mutex_lock(&lock);
    Selection **s = find_selection(hdc);
    if (*s) {
        previous = (*s)->hfont;
        if (hgdiobj) (*s)->hfont = hgdiobj;
        else { Selection *gone = *s; *s = gone->next; free(gone); }
    } else if (hgdiobj) {
        Selection *n = malloc(sizeof *n);
        if (n) { n->hdc = hdc; n->hfont = hgdiobj; n->next = selections; selections = n; }
    }
    pthread_mutex_unlock(&lock);
    return previous;
}

/* Font.ToHfont() under Mono returns the Font's own GpFont, which the managed Font frees when it
 * is disposed, so there is nothing to release here: the handle is only dropped from every device
 * context that still has it selected. */
int DeleteObject(void *hgdiobj)
{
    if (!hgdiobj) return 0;
    pthread_mutex_lock(&lock);
    for (Selection **s = &selections; *s;) {
        if ((*s)->hfont == hgdiobj) { Selection *gone = *s; *s = gone->next; free(gone); }
        else s = &(*s)->next;
    }
    pthread_mutex_unlock(&lock);
    return 1;
}

static float advance(GpGraphics *g, GpFont *f, const GpStringFormat *fmt, uint16_t ch)
{
    RectF layout = { 0, 0, 0, 0 }, box = { 0, 0, 0, 0 };
    int fitted, lines;
    if (GdipMeasureString(g, &ch, 1, f, &layout, fmt, &box, &fitted, &lines) != 0) return 0;
    return box.w;
}

/* Metrics of the font selected into hdc, in the device pixels of that Graphics. */
int GetTextMetrics(void *hdc, TEXTMETRICA *tm)
{
    GpFont *font;
    GpFontFamily *family = NULL;
    GpStringFormat *format = NULL;
    int style = 0, unit = UnitPixel;
    uint16_t em = 0, ascent = 0, descent = 0, spacing = 0;
    float lineHeight = 0, height72 = 0;

    if (!hdc || !tm) return 0;
    pthread_mutex_lock(&lock);
    Selection *s = *find_selection(hdc);
    font = s ? s->hfont : NULL;
    pthread_mutex_unlock(&lock);
    if (!font) return 0;                              /* no font selected: nothing to measure */

    if (GdipGetFontStyle(font, &style) != 0 || GdipGetFamily(font, &family) != 0) return 0;
    int familyStyle = style & (FontStyleBold | FontStyleItalic);
    int ok = GdipGetEmHeight(family, familyStyle, &em) == 0
          && GdipGetCellAscent(family, familyStyle, &ascent) == 0
          && GdipGetCellDescent(family, familyStyle, &descent) == 0
          && GdipGetLineSpacing(family, familyStyle, &spacing) == 0
          && GdipGetFontHeight(font, hdc, &lineHeight) == 0;
    GdipDeleteFontFamily(family);                     /* GdipGetFamily returns a copy */
    if (!ok || em == 0 || spacing == 0 || lineHeight <= 0) return 0;

    /* GdipGetFontHeight is the line spacing in pixels, which fixes the pixel size of the em. */
    double pxPerUnit = lineHeight / spacing;
    double emPixels = em * pxPerUnit;
    TEXTMETRICA m = { 0 };
    m.tmAscent = (int32_t)lround(ascent * pxPerUnit);
    m.tmDescent = (int32_t)lround(descent * pxPerUnit);
    m.tmHeight = m.tmAscent + m.tmDescent;
    m.tmInternalLeading = m.tmHeight - (int32_t)lround(emPixels);
    if (m.tmInternalLeading < 0) m.tmInternalLeading = 0;
    m.tmExternalLeading = (int32_t)lround(lineHeight) - m.tmHeight;
    if (m.tmExternalLeading < 0) m.tmExternalLeading = 0;

    /* Average and widest advance over the Latin letters a-z and A-Z. */
    GdipStringFormatGetGenericTypographic(&format);  /* shared by libgdiplus, not freed */
    float sum = 0, widest = 0, narrowest = 0;
    for (int i = 0; i < 52; i++) {
        float w = advance(hdc, font, format, (uint16_t)(i < 26 ? 'a' + i : 'A' + i - 26));
        sum += w;
        if (w > widest) widest = w;
        if (i == 0 || w < narrowest) narrowest = w;
    }
    m.tmAveCharWidth = (int32_t)lround(sum / 52);
    m.tmMaxCharWidth = (int32_t)ceil(widest);
    if (widest - narrowest > 0.01f) m.tmPitchAndFamily |= TMPF_FIXED_PITCH;

    m.tmWeight = (style & FontStyleBold) ? FW_BOLD : FW_NORMAL;
    m.tmItalic = (style & FontStyleItalic) ? 0xFF : 0;
    m.tmUnderlined = (style & FontStyleUnderline) ? 0xFF : 0;
    m.tmStruckOut = (style & FontStyleStrikeout) ? 0xFF : 0;
    m.tmBreakChar = ' ';                               /* GDI+ breaks lines at spaces */

    /* Resolution of the device: the pixel height against the height at 72 dpi, for fonts whose
     * size is in a physical unit (pixel and world sizes do not depend on the resolution). */
    if (GdipGetFontUnit(font, &unit) == 0 && unit != UnitPixel && unit != UnitWorld
        && GdipGetFontHeightGivenDPI(font, 72.0f, &height72) == 0 && height72 > 0) {
        m.tmDigitizedAspectX = m.tmDigitizedAspectY = (int32_t)lround(72.0 * lineHeight / height72);
    }
    *tm = m;
    return 1;
}

/* Copies (SRCCOPY, the only operation asked for) the rectangle at xSrc,ySrc of a window's device
 * context to x,y of hdcDest. The source is what the user32 stand-in's GetWindowDC gives: a
 * libgdiplus bitmap of the window's pixels. hdcDest is a GpGraphics handed out by GetHdc, which
 * libgdiplus keeps busy until ReleaseHdc, so the drawing goes through a Graphics made from the
 * HDC (as Graphics.FromHdc makes one), which draws on the same surface. */
int BitBlt(void *hdcDest, int x, int y, int width, int height, void *hdcSrc, int xSrc, int ySrc,
           uint32_t rop)
{
    GpGraphics *g;
    (void)rop;
    if (!hdcDest || !hdcSrc || GdipCreateFromHDC(hdcDest, &g) != 0) return 0;
    GpStatus status = GdipDrawImageRectRectI(g, hdcSrc, x, y, width, height, xSrc, ySrc, width,
                                             height, UnitPixel, NULL, NULL, NULL);
    GdipDeleteGraphics(g);
    return status == 0;
}
