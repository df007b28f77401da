/* Stands in for the native drawing library DwgLibrary.dll that 012's DwgDatabase calls: it reads the
 * AutoCAD stand-in's text drawings (one record a line, tab-separated) and edits their reference
 * records (XREF, IMAGE, DWFREF, DGNREF: kind, block name, path), title-block attributes (ATTRIB: block,
 * tag, value), summary and custom properties (SUMMARY, CUSTOM) and header values (HEADERVAR).
 * Strings come in as UTF-16 (CharSet.Unicode); bool is a 4-byte int. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef int BOOL;
typedef struct { char *file; int count, cap; char **lines; } Drawing;

static const char *HEADER = "CAD-STANDIN-DRAWING 1";
static const char *ENCRYPTED = "CAD-STANDIN-DRAWING 1 ENCRYPTED";
static const char *KINDS[] = { "", "XREF", "IMAGE", "DWFREF", "DGNREF" };
static int host_started, ref_dlls_loaded;

static char *utf8(const uint16_t *w)
{
	size_t n = 0, i, o = 0;
	if (!w) return strdup("");
	while (w[n]) n++;
	char *s = malloc(n * 4 + 1);
	for (i = 0; i < n; i++) {
		uint32_t c = w[i];
		if (c >= 0xD800 && c < 0xDC00 && i + 1 < n) { c = 0x10000 + ((c - 0xD800) << 10) + (w[i + 1] - 0xDC00); i++; }
		if (c < 0x80) s[o++] = c;
		else if (c < 0x800) { s[o++] = 0xC0 | (c >> 6); s[o++] = 0x80 | (c & 0x3F); }
		else if (c < 0x10000) { s[o++] = 0xE0 | (c >> 12); s[o++] = 0x80 | ((c >> 6) & 0x3F); s[o++] = 0x80 | (c & 0x3F); }
		else { s[o++] = 0xF0 | (c >> 18); s[o++] = 0x80 | ((c >> 12) & 0x3F); s[o++] = 0x80 | ((c >> 6) & 0x3F); s[o++] = 0x80 | (c & 0x3F); }
	}
	s[o] = 0;
	for (i = 0; i < o; i++) if (s[i] == '\\') s[i] = '/';
	return s;
}

static void add_line(Drawing *d, const char *text)
{
	if (d->count == d->cap) { d->cap = d->cap ? d->cap * 2 : 32; d->lines = realloc(d->lines, d->cap * sizeof(char *)); }
	d->lines[d->count++] = strdup(text);
}

static void set_line(Drawing *d, int i, const char *text) { free(d->lines[i]); d->lines[i] = strdup(text); }

/* Field n (0-based) of a tab-separated line, copied into buf; empty when the line has fewer. */
static const char *field(const char *line, int n, char *buf, size_t size)
{
	const char *p = line, *e;
	while (n-- > 0) { p = strchr(p, '\t'); if (!p) { buf[0] = 0; return buf; } p++; }
	e = strchr(p, '\t'); if (!e) e = p + strlen(p);
	size_t len = (size_t)(e - p) < size - 1 ? (size_t)(e - p) : size - 1;
	memcpy(buf, p, len); buf[len] = 0;
	return buf;
}

static const char *base_name(const char *path) { const char *s = strrchr(path, '/'); return s ? s + 1 : path; }

/* The folder of path joined with rel, with "." and ".." folded. */
static void resolve(const char *parent, const char *rel, char *out, size_t size)
{
	char tmp[4096], *parts[512], *tok, *save;
	int n = 0, i;
	if (rel[0] == '/') snprintf(tmp, sizeof tmp, "%s", rel);
	else { const char *s = strrchr(parent, '/'); snprintf(tmp, sizeof tmp, "%.*s/%s", s ? (int)(s - parent) : 0, parent, rel); }
	for (tok = strtok_r(tmp, "/", &save); tok && n < 512; tok = strtok_r(NULL, "/", &save)) {
		if (!strcmp(tok, ".")) continue;
		if (!strcmp(tok, "..")) { if (n) n--; continue; }
		parts[n++] = tok;
	}
	out[0] = 0;
	for (i = 0; i < n; i++) { strncat(out, "/", size - strlen(out) - 1); strncat(out, parts[i], size - strlen(out) - 1); }
}

/* The path of target relative to the folder of from. */
static void relative(const char *from, const char *target, char *out, size_t size)
{
	char dir[4096];
	const char *s = strrchr(from, '/');
	snprintf(dir, sizeof dir, "%.*s/", s ? (int)(s - from) : 0, from);
	size_t common = 0, i;
	for (i = 0; dir[i] && target[i] && dir[i] == target[i]; i++) if (dir[i] == '/') common = i + 1;
	out[0] = 0;
	for (i = common; dir[i]; i++) if (dir[i] == '/') strncat(out, "../", size - strlen(out) - 1);
	strncat(out, target + common, size - strlen(out) - 1);
}

void InitializeHost(void) { host_started = 1; }
void UnInitializeHost(void) { host_started = 0; }
BOOL LoadDllsToUpdateRefs(void) { ref_dlls_loaded = 1; return 1; }
void UnloadUpdateRefDlls(void) { ref_dlls_loaded = 0; }

/* Reads a drawing; a missing or foreign file gives 0 and status 1, an encrypted one status 2. */
void *Open(const uint16_t *file, int share, int *status)
{
	char *name = utf8(file), line[8192];
	FILE *f = fopen(name, "r");
	*status = 1;
	if (!f) { free(name); return NULL; }
	Drawing *d = calloc(1, sizeof *d);
	d->file = name;
	while (fgets(line, sizeof line, f)) { line[strcspn(line, "\r\n")] = 0; add_line(d, line); }
	fclose(f);
	if (d->count == 0 || strcmp(d->lines[0], HEADER)) {
		*status = (d->count && !strcmp(d->lines[0], ENCRYPTED)) ? 2 : 1;
		int i; for (i = 0; i < d->count; i++) free(d->lines[i]);
		free(d->lines); free(d->file); free(d);
		return NULL;
	}
	*status = 0;
	return d;
}

void Close(Drawing *d)
{
	int i;
	if (!d) return;
	for (i = 0; i < d->count; i++) free(d->lines[i]);
	free(d->lines); free(d->file); free(d);
}

void Save(Drawing *d, const uint16_t *file, BOOL latest)
{
	char *name = utf8(file);
	FILE *f = fopen(name[0] ? name : d->file, "w");
	int i;
	if (f) { for (i = 0; i < d->count; i++) fprintf(f, "%s\n", d->lines[i]); fclose(f); }
	free(name);
}

static int is_reference(const char *line)
{
	int k; char kind[64];
	field(line, 0, kind, sizeof kind);
	for (k = 1; k <= 4; k++) if (!strcmp(kind, KINDS[k])) return k;
	return 0;
}

/* Points each reference of the given kind that resolved (from the old parent) to the old child at
 * the new child: relative from the new parent when it was relative, else the full path. */
BOOL FixPathsUsingDbxEngine(Drawing *d, const uint16_t *oldParent, const uint16_t *newParent, const uint16_t *oldChild, const uint16_t *newChild, int kind, BOOL *edited)
{
	char *op = utf8(oldParent), *np = utf8(newParent), *oc = utf8(oldChild), *nc = utf8(newChild);
	char block[1024], path[4096], full[4096], line[8192];
	int i, fixed = 0;
	if (d && kind >= 1 && kind <= 4) {
		for (i = 0; i < d->count; i++) {
			if (is_reference(d->lines[i]) != kind) continue;
			field(d->lines[i], 1, block, sizeof block);
			field(d->lines[i], 2, path, sizeof path);
			resolve(op, path, full, sizeof full);
			if (strcasecmp(full, oc) && !(strchr(path, '/') == NULL && !strcasecmp(path, base_name(oc)))) continue;
			if (path[0] == '/') snprintf(full, sizeof full, "%s", nc);
			else relative(np, nc, full, sizeof full);
			snprintf(line, sizeof line, "%s\t%s\t%s", KINDS[kind], block, full);
			set_line(d, i, line);
			fixed = 1;
		}
	}
	if (fixed) *edited = 1;
	free(op); free(np); free(oc); free(nc);
	return fixed;
}

/* Re-points the references named like the old child at the new child's path. */
void RepairRelativePaths(Drawing *d, const uint16_t *oldChild, const uint16_t *newChild)
{
	char *oc = utf8(oldChild), *nc = utf8(newChild), block[1024], path[4096], line[8192];
	int i, k;
	for (i = 0; d && i < d->count; i++) {
		if (!(k = is_reference(d->lines[i]))) continue;
		field(d->lines[i], 1, block, sizeof block);
		field(d->lines[i], 2, path, sizeof path);
		if (strcasecmp(base_name(path), base_name(oc))) continue;
		snprintf(line, sizeof line, "%s\t%s\t%s", KINDS[k], block, nc);
		set_line(d, i, line);
	}
	free(oc); free(nc);
}

BOOL RemoveXrefBlock(Drawing *d, const uint16_t *child)
{
	char *c = utf8(child), path[4096];
	int i, j, removed = 0;
	for (i = 0; d && i < d->count; i++) {
		if (is_reference(d->lines[i]) != 1) continue;
		field(d->lines[i], 2, path, sizeof path);
		if (strcasecmp(base_name(path), base_name(c))) continue;
		free(d->lines[i]);
		for (j = i + 1; j < d->count; j++) d->lines[j - 1] = d->lines[j];
		d->count--; i--; removed = 1;
	}
	free(c);
	return removed;
}

static int find(Drawing *d, const char *kind, const char *a, const char *b)
{
	char buf[4096];
	int i;
	for (i = 0; d && i < d->count; i++) {
		if (strcmp(field(d->lines[i], 0, buf, sizeof buf), kind)) continue;
		if (strcasecmp(field(d->lines[i], 1, buf, sizeof buf), a)) continue;
		if (b && strcasecmp(field(d->lines[i], 2, buf, sizeof buf), b)) continue;
		return i;
	}
	return -1;
}

BOOL CheckForAcadEBlock(Drawing *d) { return find(d, "BLOCK", "WD_M", NULL) >= 0; }
BOOL IsSupportedFileVersion(Drawing *d) { return d && !strcmp(d->lines[0], HEADER); }
BOOL GetDwgHasOwnerGuid(Drawing *d) { return find(d, "HEADERVAR", "OWNERGUID", NULL) >= 0; }

int GetDwgFileType(Drawing *d)
{
	char buf[64];
	int i = find(d, "HEADERVAR", "FILETYPE", NULL);
	return i < 0 ? 1 : atoi(field(d->lines[i], 2, buf, sizeof buf));
}

/* Sets the value of a block's attribute; false when the block has no such attribute. */
BOOL UpdateProperty(Drawing *d, const uint16_t *block, const uint16_t *tag, const uint16_t *value, BOOL prompt)
{
	char *b = utf8(block), *t = utf8(tag), *v = utf8(value), line[8192];
	int i = find(d, "ATTRIB", b, t);
	if (i >= 0) { snprintf(line, sizeof line, "ATTRIB\t%s\t%s\t%s", b, t, v); set_line(d, i, line); }
	free(b); free(t); free(v);
	return i >= 0;
}

static BOOL set_value(Drawing *d, const char *kind, const uint16_t *id, const uint16_t *value)
{
	char *k = utf8(id), *v = utf8(value), line[8192];
	int i = find(d, kind, k, NULL);
	if (!d) { free(k); free(v); return 0; }
	snprintf(line, sizeof line, "%s\t%s\t%s", kind, k, v);
	if (i >= 0) set_line(d, i, line); else add_line(d, line);
	free(k); free(v);
	return 1;
}

void *GetSummaryInfo(Drawing *d) { return d; }
BOOL UpdateSummaryProperty(Drawing *d, void *info, const uint16_t *id, const uint16_t *value) { return info && set_value(d, "SUMMARY", id, value); }
BOOL UpdateCustomProperty(Drawing *d, void *info, const uint16_t *id, const uint16_t *value) { return info && set_value(d, "CUSTOM", id, value); }
BOOL UpdateDwgHeaderProperty(Drawing *d, const uint16_t *id, const uint16_t *value) { return set_value(d, "HEADERVAR", id, value); }
