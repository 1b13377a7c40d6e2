/* Stand-in for ReadInfo.dll, the native print-file reading library that the sample programs call.
   The library itself can't be had here, so this one does its work: each reader reads only its own
   language, told by content, sorts the pages into BW, grey and colour, and reports copies, page size and paper name.
   PostScript and EPS are rendered by Ghostscript (gs on PATH); PCL 5 is scanned here. It holds no
   valid registration code: no code unlocks it, only a test's own call to StandInSetRegistered. */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

enum { COLOR = 1, BW = 2, GRAY = 3 };
static const char *classNames[] = { "", "Color", "BW", "Gray" };
static const struct { int code; const char *name; double width, height; } papers[] = {
  { 1, "Executive", 522, 756 }, { 2, "Letter", 612, 792 }, { 3, "Legal", 612, 1008 },
  { 25, "A5", 420, 595 }, { 26, "A4", 595, 842 }, { 27, "A3", 842, 1191 } };

static int registered, grayAsColor, debug;
static int lastReadOk, pageCount, pageCapacity, *pageClasses, copies;
static double width, height;
static const char *language = "", *paperName = "", *failure = "no file read yet";
static char fileName[4096];

static void addPage(int pageClass, double pageWidth, double pageHeight)
{
  if (pageCount == pageCapacity)
    pageClasses = realloc(pageClasses, (pageCapacity = pageCapacity * 2 + 16) * sizeof *pageClasses);
  if (pageCount == 0) { width = pageWidth; height = pageHeight; }
  pageClasses[pageCount++] = pageClass;
}

/* Skips a universal exit and the @PJL lines in front of the print language. */
static long skipPJL(const char *data, long size)
{
  long i = size >= 9 && !memcmp(data, "\033%-12345X", 9) ? 9 : 0;
  while (size - i >= 4 && !memcmp(data + i, "@PJL", 4))
    while (i < size && data[i++] != '\n') ;
  return i;
}

static int ppmNumber(FILE *f)
{
  int c, n = 0;
  while ((c = getc(f)) == '#' || isspace(c))
    if (c == '#') while ((c = getc(f)) != '\n' && c != EOF) ;
  for (; isdigit(c); c = getc(f)) n = n * 10 + c - '0';
  return n;
}

/* Ghostscript renders each page at 72 dpi, so pixels are points; it writes a page once a copy. */
static int readPostScript(const char *data, long size, int renderToPDF)
{
  const char *p = memmem(data, size, "/NumCopies", 10), *q = memmem(data, size, "/#copies", 8);
  copies = p ? atoi(p + 10) : q ? atoi(q + 8) : 1;
  if (copies < 1) copies = 1;
  setenv("READINFO_IN", fileName, 1);
  FILE *f = popen("gs -q -dSAFER -dBATCH -dNOPAUSE -sstdout=%stderr -sDEVICE=ppmraw -r72 -sPAPERSIZE=letter"
                  " -sOutputFile=- \"$READINFO_IN\"", "r");
  if (!f) return 0;
  for (int frame = 0; getc(f) == 'P' && getc(f) == '6'; frame++) {
    int w = ppmNumber(f), h = ppmNumber(f), pageClass = BW;
    ppmNumber(f);
    unsigned char *pixels = malloc((size_t)w * h * 3);
    size_t n = fread(pixels, 1, (size_t)w * h * 3, f);
    for (size_t i = 0; i + 2 < n && pageClass != COLOR; i += 3)
      if (pixels[i] != pixels[i + 1] || pixels[i + 1] != pixels[i + 2]) pageClass = COLOR;
      else if (pixels[i] != 0 && pixels[i] != 255) pageClass = GRAY;
    free(pixels);
    if (frame % copies == 0) addPage(pageClass, w, h);
  }
  if (pclose(f) != 0) return 0;
  if (renderToPDF) {
    char pdf[sizeof fileName + 4];
    snprintf(pdf, sizeof pdf, "%s.pdf", fileName);
    setenv("READINFO_OUT", pdf, 1);
    if (system("gs -q -dSAFER -dBATCH -dNOPAUSE -sDEVICE=pdfwrite -sPAPERSIZE=letter"
               " -sOutputFile=\"$READINFO_OUT\" \"$READINFO_IN\" >&2") != 0) return 0;
  }
  return 1;
}

/* A plain scan of PCL 5 escape sequences; data must hold NULs after its last byte. */
static void readPCL(const unsigned char *data, long size)
{
  int palette = 1, shading = 0, marks = 0, pageClass = BW, paper = 1;
  copies = 1;
  for (long i = 0; i < size; i++) {
    int c = data[i];
    if (c == '\f' || (c == 27 && data[i + 1] == 'E')) {
      if (c == '\f' || marks) {
        addPage(pageClass, papers[paper].width, papers[paper].height);
        pageClass = BW; marks = 0;
      }
      i += c == 27;
    } else if (c == 27 && !memcmp(data + i, "\033%-12345X", 9)) {
      break;
    } else if (c == 27 && data[i + 1] >= '!' && data[i + 1] <= '/' && data[i + 2]) {
      int kind = data[i + 1], group = data[i + 2], parameter;
      long skip = 0;
      i += 3;
      do {
        long value = 0, sign = data[i] == '-' ? -1 : 1;
        if (data[i] == '-' || data[i] == '+') i++;
        for (; isdigit(data[i]); i++) value = value * 10 + data[i] - '0';
        if (data[i] == '.') while (isdigit(data[++i])) ;
        value *= sign;
        parameter = toupper(data[i]);
        if (kind == '&' && group == 'l' && parameter == 'A') {
          for (int p = 0; p < 6; p++) if (papers[p].code == value) paper = p;
        } else if (kind == '&' && group == 'l' && parameter == 'X') copies = value;
        else if (kind == '*' && group == 'r' && parameter == 'U') palette = value;
        else if (kind == '*' && group == 'v' && parameter == 'S') {
          if ((palette == 3 || palette == -3) && value != 0 && value != 7) pageClass = COLOR;
        } else if (kind == '*' && group == 'c' && parameter == 'G') shading = value;
        else if (kind == '*' && group == 'c' && parameter == 'P') {
          marks = 1;
          if (value == 2 && shading >= 1 && shading <= 99 && pageClass == BW) pageClass = GRAY;
        } else if (parameter == 'W' || (kind == '*' && group == 'b' && parameter == 'V')
                   || (kind == '&' && group == 'p' && parameter == 'X')) {
          /* The command carries data bytes: raster rows and transparent print data are marks. */
          skip = value > 0 ? value : 0;
          if (skip && ((kind == '*' && group == 'b') || (kind == '&' && group == 'p'))) marks = 1;
        }
      } while (islower(data[i++]) && i < size);
      i--;
      i += skip < size - 1 - i ? skip : size - 1 - i;
    } else if (c == 27) {
      i++; /* a two-character escape sequence */
    } else if (c > ' ') {
      marks = 1;
    }
  }
  if (marks) addPage(pageClass, papers[paper].width, papers[paper].height);
}

static int readFile(const char *name, int postScript, int renderToPDF, unsigned *bwPageCount, unsigned *colorPageCount,
                    unsigned *copyCount, double *pagewidth, double *pageheight, char *paperSizeName)
{
  lastReadOk = pageCount = 0;
  language = "";
  snprintf(fileName, sizeof fileName, "%s", name ? name : "");
  for (char *p = fileName; *p; p++) if (*p == '\\') *p = '/';
  if (!registered) {
    failure = "not registered";
    fprintf(stderr, "ReadInfo: not registered, %s is not read\n", fileName);
    return 0;
  }
  FILE *f = fopen(fileName, "rb");
  long size = f && fseek(f, 0, SEEK_END) == 0 ? ftell(f) : -1;
  char *data = size >= 0 ? calloc(size + 16, 1) : NULL; /* NULs after the data end every scan */
  int ok = data && fseek(f, 0, SEEK_SET) == 0 && fread(data, 1, size, f) == (size_t)size;
  if (f) fclose(f);
  failure = "the file is missing or unreadable";
  if (ok) {
    long start = skipPJL(data, size);
    int isPostScript = !memcmp(data + start, "%!", 2) || !memcmp(data + start, "\xC5\xD0\xD3\xC6", 4);
    if (isPostScript != postScript) {
      failure = postScript ? "not a PostScript file" : "not a PCL file";
      ok = 0;
    } else if (isPostScript) {
      language = "PostScript";
      failure = "Ghostscript could not render the file";
      ok = readPostScript(data, size, renderToPDF);
      if (!ok) pageCount = 0;
    } else {
      language = "PCL";
      readPCL((unsigned char *)data + start, size - start);
    }
  }
  free(data);
  if (!ok) return 0;
  unsigned bw = 0, color = 0;
  for (int i = 0; i < pageCount; i++) {
    if (pageClasses[i] == COLOR || (pageClasses[i] == GRAY && grayAsColor)) color++; else bw++;
    if (debug) fprintf(stderr, "ReadInfo: page %d %s\n", i + 1, classNames[pageClasses[i]]);
  }
  paperName = "Custom";
  for (int p = 0; p < 6; p++)
    if (width - papers[p].width <= 1 && papers[p].width - width <= 1
        && height - papers[p].height <= 1 && papers[p].height - height <= 1) paperName = papers[p].name;
  *bwPageCount = bw; *colorPageCount = color; *copyCount = copies;
  *pagewidth = width; *pageheight = height;
  strcpy(paperSizeName, paperName);
  return lastReadOk = 1;
}

int ReadInfoFromPCLFile(const char *fileName, int bIsRenderToPDF, unsigned *bwPageCount, unsigned *colorPageCount,
                        unsigned *copyCount, double *pagewidth, double *pageheight, char *paperSizeName)
{
  return readFile(fileName, 0, bIsRenderToPDF, bwPageCount, colorPageCount, copyCount, pagewidth, pageheight, paperSizeName);
}

int ReadInfoFromPSFile(const char *fileName, int bIsRenderToPDF, unsigned *bwPageCount, unsigned *colorPageCount,
                       unsigned *copyCount, double *pagewidth, double *pageheight, char *paperSizeName)
{
  return readFile(fileName, 1, bIsRenderToPDF, bwPageCount, colorPageCount, copyCount, pagewidth, pageheight, paperSizeName);
}

/* No code is valid for the stand-in, so the check stays in force. */
void ReadInfoSetCode(const char *code) { (void)code; }

/* Only tests call this. */
void StandInSetRegistered(int enable) { registered = enable != 0; }

void ReadInfoEnableDebug(int enable) { debug = enable != 0; }

int ReadInfoIdentifyGrayAsColor(int enable)
{
  int before = grayAsColor;
  grayAsColor = enable != 0;
  return before;
}

int ReadInfoGetPageCount(void) { return pageCount; }

int ReadInfoGetPageColorInfo(int page) { return page >= 0 && page < pageCount ? pageClasses[page] : 0; }

int ReadInfoGetAllInfo(char *buffer, int length)
{
  char *report = NULL;
  size_t size = 0;
  FILE *f = open_memstream(&report, &size);
  if (!lastReadOk) fprintf(f, "%s: %s", fileName, failure);
  else {
    fprintf(f, "File: %s\nLanguage: %s\nPages: %d\nCopies: %d\nSize: %g x %g (%s)", fileName, language,
            pageCount, copies, width, height, paperName);
    for (int i = 0; i < pageCount; i++) fprintf(f, "\nPage %d: %s", i + 1, classNames[pageClasses[i]]);
  }
  fclose(f);
  int written = 0;
  if (buffer && length > 0) {
    written = size < (size_t)length ? (int)size : length - 1;
    memcpy(buffer, report, written);
    buffer[written] = 0;
  }
  free(report);
  return written;
}
