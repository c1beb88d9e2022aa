/* A stand-in for texttopdf.dll, which can't be had here: the calls that the two programs make,
 * done with libharu (pages, fonts, text, drawing, outlines, encryption) and qpdf (adding pages
 * to an existing PDF). Coordinates are points from the page's top-left corner, y downwards;
 * colours are COLORREF values, red in the low byte. */
#include <hpdf.h>
#include <qpdf/qpdf-c.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

static struct doc {
	HPDF_Doc pdf;
	HPDF_Page page;
	HPDF_Font font;
	float size, top;
	int rotate, append;
	char *path, *mark;
} docs[64];

static const char *std14[] = {"Courier", "Courier-Bold", "Courier-Oblique", "Courier-BoldOblique",
	"Helvetica", "Helvetica-Bold", "Helvetica-Oblique", "Helvetica-BoldOblique", "Times-Roman",
	"Times-Bold", "Times-Italic", "Times-BoldItalic", "Symbol", "ZapfDingbats"};

static struct doc *get(int id)
{
	return id > 0 && id <= 64 && docs[id - 1].pdf ? &docs[id - 1] : NULL;
}

/* The document of a handle with a page open. */
static struct doc *drawing(int id)
{
	struct doc *d = get(id);
	return d && d->page ? d : NULL;
}

static void rgb(HPDF_Page page, int c, int fill)
{
	float r = (c & 255) / 255.0f, g = (c >> 8 & 255) / 255.0f, b = (c >> 16 & 255) / 255.0f;
	if (fill)
		HPDF_Page_SetRGBFill(page, r, g, b);
	else
		HPDF_Page_SetRGBStroke(page, r, g, b);
}

/* Puts the waiting bookmark, if any, on the open page. */
static void mark(struct doc *d)
{
	if (d->mark && d->page) {
		HPDF_Outline o = HPDF_CreateOutline(d->pdf, NULL, d->mark, NULL);
		HPDF_Outline_SetDestination(o, HPDF_Page_CreateDestination(d->page));
		free(d->mark);
		d->mark = NULL;
	}
}

/* Opens a new page, of the default size where width or height is 0. */
static void newpage(struct doc *d, int width, int height)
{
	d->page = HPDF_AddPage(d->pdf);
	if (width > 0 && height > 0) {
		HPDF_Page_SetWidth(d->page, width);
		HPDF_Page_SetHeight(d->page, height);
	}
	HPDF_Page_SetRotate(d->page, d->rotate);
	mark(d);
}

/* Lays s in color in lines of at most width points from (x, y) down, aligned by the Ap_DT_
 * bits of format (1 centre, 2 right, 16 break at spaces); where bottom is above 0, a line that
 * would pass it goes onto a new page at d->top. Returns the y below the last line. */
static float lay(struct doc *d, const char *s, float x, float y, float width, int format, float bottom,
	int color)
{
	float line = d->size * 1.2f;
	HPDF_Page_SetFontAndSize(d->page, d->font, d->size);
	rgb(d->page, color, 1);
	do {
		size_t n = format & 16 ? HPDF_Page_MeasureText(d->page, s, width, HPDF_TRUE, NULL) : strlen(s);
		if (n == 0)
			n = HPDF_Page_MeasureText(d->page, s, width, HPDF_FALSE, NULL);
		if (n == 0 && *s)
			n = 1;
		char *piece = strndup(s, n);
		for (size_t k = strlen(piece); k > 0 && piece[k - 1] == ' '; k--)
			piece[k - 1] = 0;
		if (bottom > 0 && y + line > bottom) {
			newpage(d, HPDF_Page_GetWidth(d->page), HPDF_Page_GetHeight(d->page));
			HPDF_Page_SetFontAndSize(d->page, d->font, d->size);
			rgb(d->page, color, 1);
			y = d->top;
		}
		float room = width - HPDF_Page_TextWidth(d->page, piece);
		HPDF_Page_BeginText(d->page);
		HPDF_Page_TextOut(d->page, x + (format & 1 ? room / 2 : format & 2 ? room : 0),
			HPDF_Page_GetHeight(d->page) - y - d->size, piece);
		HPDF_Page_EndText(d->page);
		free(piece);
		y += line;
		s += n;
		while (*s == ' ')
			s++;
	} while (*s);
	return y;
}

int apCreate(const char *path)
{
	int existed = access(path, F_OK) == 0;
	FILE *f = fopen(path, "a");
	if (!f)
		return 0;
	fclose(f);
	if (!existed)
		remove(path);
	for (int i = 0; i < 64; i++)
		if (!docs[i].pdf) {
			docs[i] = (struct doc){.pdf = HPDF_New(NULL, NULL), .path = strdup(path)};
			return i + 1;
		}
	return 0;
}

int apOpen(const char *path)
{
	qpdf_data q = qpdf_init();
	qpdf_set_suppress_warnings(q, QPDF_TRUE);
	/* Taking the error keeps qpdf_cleanup from printing it as unhandled. */
	int bad = (qpdf_read(q, path, NULL) & QPDF_ERRORS) && qpdf_get_error(q);
	qpdf_cleanup(&q);
	int id = bad ? 0 : apCreate(path);
	if (id > 0)
		docs[id - 1].append = 1;
	return id;
}

/* Adds the pages of d's document after those of the PDF at d->path. */
static void append(struct doc *d)
{
	HPDF_SaveToStream(d->pdf);
	HPDF_UINT32 size = HPDF_GetStreamSize(d->pdf);
	char *buf = malloc(size);
	HPDF_ReadFromStream(d->pdf, (HPDF_BYTE *)buf, &size);
	qpdf_data q = qpdf_init(), pages = qpdf_init();
	qpdf_read(q, d->path, NULL);
	qpdf_read_memory(pages, "pages", buf, size, NULL);
	for (int i = 0; i < qpdf_get_num_pages(pages); i++)
		qpdf_add_page(q, pages, qpdf_get_page_n(pages, i), QPDF_FALSE);
	qpdf_init_write_memory(q);
	qpdf_write(q);
	FILE *f = fopen(d->path, "wb");
	if (f) {
		fwrite(qpdf_get_buffer(q), 1, qpdf_get_buffer_length(q), f);
		fclose(f);
	}
	qpdf_cleanup(&pages);
	qpdf_cleanup(&q);
	free(buf);
}

void apClose(int id)
{
	struct doc *d = get(id);
	if (!d)
		return;
	if (d->append)
		append(d);
	else
		HPDF_SaveToFile(d->pdf, d->path);
	HPDF_Free(d->pdf);
	free(d->path);
	free(d->mark);
	*d = (struct doc){0};
}

int apAddInfo(int id, const char *title, const char *subject, const char *author, const char *keywords,
	const char *creator)
{
	struct doc *d = get(id);
	if (!d)
		return -1;
	HPDF_SetInfoAttr(d->pdf, HPDF_INFO_TITLE, title);
	HPDF_SetInfoAttr(d->pdf, HPDF_INFO_SUBJECT, subject);
	HPDF_SetInfoAttr(d->pdf, HPDF_INFO_AUTHOR, author);
	HPDF_SetInfoAttr(d->pdf, HPDF_INFO_KEYWORDS, keywords);
	HPDF_SetInfoAttr(d->pdf, HPDF_INFO_CREATOR, creator);
	return 0;
}

int apSetFunction(int id, int code, int para1, int para2, const char *szPara3, const char *szPara4)
{
	struct doc *d = get(id);
	if (!d)
		return -1;
	switch (code) {
	case 105: /* Encrypt: key length in bits, permissions 1 print, 2 copy, 4 modify */
		if (HPDF_SetPassword(d->pdf, szPara3, szPara4 ? szPara4 : ""))
			return -1;
		HPDF_SetPermission(d->pdf, (para2 & 1 ? HPDF_ENABLE_PRINT : 0) | (para2 & 2 ? HPDF_ENABLE_COPY : 0)
			| (para2 & 4 ? HPDF_ENABLE_EDIT_ALL : 0));
		HPDF_SetEncryptionMode(d->pdf, para1 > 40 ? HPDF_ENCRYPT_R3 : HPDF_ENCRYPT_R2, para1 / 8);
		return 0;
	case 106: { /* Font: 1 by the name in szPara3, 200 to 213 the standard 14; para2 the size */
		const char *name = para1 >= 200 && para1 <= 213 ? std14[para1 - 200] : para1 == 1 ? szPara3 : NULL;
		if (name && strcmp(name, "Arial") == 0)
			name = "Helvetica";
		HPDF_Font font = name ? HPDF_GetFont(d->pdf, name, NULL) : NULL;
		if (!font)
			return -1;
		d->font = font;
		d->size = para2;
		return 0;
	}
	case 109: /* NewOrClosePage */
		if (para1)
			newpage(d, 0, 0);
		else
			d->page = NULL;
		return 0;
	case 110: /* BookMark, on the open page or else the next one opened */
		free(d->mark);
		d->mark = strdup(szPara3 ? szPara3 : "");
		mark(d);
		return 0;
	case 121: /* ViewerPreferences: flags and page mode */
		HPDF_SetViewerPreference(d->pdf, para1 & 31);
		HPDF_SetPageMode(d->pdf, para2);
		return 0;
	case 122: /* pageOrientation of the pages opened after it */
		d->rotate = para1;
		return 0;
	}
	return -1;
}

int apAddTextEx(int id, int x, int y, const char *str, int color)
{
	struct doc *d = drawing(id);
	if (!d)
		return -1;
	lay(d, str, x, y, HPDF_Page_GetWidth(d->page), 0, 0, color);
	return 0;
}

int apAddText(int id, int x, int y, int width, int height, const char *str, int color, int bkcolor, int lformat)
{
	struct doc *d = drawing(id);
	if (!d)
		return -1;
	rgb(d->page, bkcolor, 1);
	HPDF_Page_Rectangle(d->page, x, HPDF_Page_GetHeight(d->page) - y - height, width, height);
	HPDF_Page_Fill(d->page);
	lay(d, str, x, y, width, lformat, 0, color);
	return 0;
}

/* s with each tab widened by spaces to the next multiple of tab columns. */
static char *expand(const char *s, int tab)
{
	char *out = malloc(strlen(s) * (tab > 0 ? tab : 1) + 1), *o = out;
	for (; *s; s++)
		if (*s == '\t' && tab > 0)
			do
				*o++ = ' ';
			while ((o - out) % tab);
		else
			*o++ = *s;
	*o = 0;
	return out;
}

int apAddTxt(int id, const char *lpFileName, int color, int pagewidth, int pageheight, int AutoNewLine,
	int AutoWidthAdjust, int LeftMargin, int RightMargin, int TopMargin, int BottomMargin, int TabSize)
{
	struct doc *d = get(id);
	FILE *f = d ? fopen(lpFileName, "r") : NULL;
	if (!f)
		return -1;
	newpage(d, pagewidth, pageheight);
	d->top = TopMargin;
	float y = TopMargin, width = HPDF_Page_GetWidth(d->page) - LeftMargin - RightMargin;
	char *line = NULL;
	size_t cap = 0;
	while (getline(&line, &cap, f) >= 0) {
		line[strcspn(line, "\r\n")] = 0;
		char *text = expand(line, TabSize);
		y = lay(d, text, LeftMargin, y, width, AutoNewLine ? 16 : 0,
			HPDF_Page_GetHeight(d->page) - BottomMargin, color);
		free(text);
	}
	free(line);
	fclose(f);
	d->page = NULL;
	return 0;
}

int apAddLine(int id, int sx, int sy, int ex, int ey, int side_width, int side_color)
{
	struct doc *d = drawing(id);
	if (!d)
		return -1;
	float h = HPDF_Page_GetHeight(d->page);
	HPDF_Page_SetLineWidth(d->page, side_width);
	rgb(d->page, side_color, 0);
	HPDF_Page_MoveTo(d->page, sx, h - sy);
	HPDF_Page_LineTo(d->page, ex, h - ey);
	HPDF_Page_Stroke(d->page);
	return 0;
}

int apAddRect(int id, int sx, int sy, int ex, int ey, int side_width, int side_color, int flagFill, int fill_color)
{
	struct doc *d = drawing(id);
	if (!d)
		return -1;
	HPDF_Page_SetLineWidth(d->page, side_width);
	rgb(d->page, side_color, 0);
	rgb(d->page, fill_color, 1);
	HPDF_Page_Rectangle(d->page, sx, HPDF_Page_GetHeight(d->page) - ey, ex - sx, ey - sy);
	if (flagFill)
		HPDF_Page_FillStroke(d->page);
	else
		HPDF_Page_Stroke(d->page);
	return 0;
}
