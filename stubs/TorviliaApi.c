/* Stand-in for TorviliaApi.dll, the accounting system's native API (not to be had here). It
   rebuilds none of the system: a login that refuses only an empty firm or user, tables kept in
   memory for the session with a few seeded rows for the lookups, and an import of invoices from
   XML. Each post prints the table and its fields to standard output. Built as a shared object
   named TorviliaApi.dll, which R2Api loads through the kernel32 stand-in.
   Calls that can fail return 0 for a failure (the import returns nonzero) and keep its text
   for ApiGetLastError. */
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>
#include <libxml/parser.h>

#define MAXFIELDS 48
#define MAXROWS 1024
#define MAXTABLES 48
#define MAXHANDLES 64

typedef struct { int n; char *name[MAXFIELDS], *value[MAXFIELDS]; } Record;
typedef struct { char *name; Record *rows[MAXROWS]; int n, next_id; } Table;
enum { BROWSE, INSERT, EDIT };
/* An open table: its current row, its state and the record being inserted or edited. */
typedef struct {
    Table *t; int used, read_only, cur, state, filtered; Record buf;
    char filter_field[64], filter_op; double filter_value;
} Cursor;

static Table tables[MAXTABLES];
static int ntables;
static Cursor cursors[MAXHANDLES + 1]; /* handle 0 stands for a failure */
static int logged_in, module, period_year, period_month;
static char last_error[512];

static int fail(const char *fmt, ...) {
    va_list ap;
    va_start(ap, fmt);
    vsnprintf(last_error, sizeof last_error, fmt, ap);
    va_end(ap);
    return 0;
}

/* Field names match regardless of case. */
static const char *rec_get(const Record *r, const char *name) {
    for (int i = 0; i < r->n; i++)
        if (!strcasecmp(r->name[i], name)) return r->value[i];
    return NULL;
}

static int rec_set(Record *r, const char *name, const char *value) {
    for (int i = 0; i < r->n; i++)
        if (!strcasecmp(r->name[i], name)) {
            free(r->value[i]);
            r->value[i] = strdup(value);
            return 1;
        }
    if (r->n == MAXFIELDS) return fail("Za dużo pól w rekordzie: %s", name);
    r->name[r->n] = strdup(name);
    r->value[r->n++] = strdup(value);
    return 1;
}

static void rec_clear(Record *r) {
    for (int i = 0; i < r->n; i++) { free(r->name[i]); free(r->value[i]); }
    r->n = 0;
}

static void rec_copy(Record *to, const Record *from) {
    rec_clear(to);
    for (int i = 0; i < from->n; i++) rec_set(to, from->name[i], from->value[i]);
}

/* One set of records per table name, made on first use. */
static Table *table(const char *name) {
    for (int i = 0; i < ntables; i++)
        if (!strcasecmp(tables[i].name, name)) return &tables[i];
    if (ntables == MAXTABLES) return NULL;
    Table *t = &tables[ntables++];
    t->name = strdup(name);
    t->n = 0;
    t->next_id = 1;
    return t;
}

/* Appends a copy of the record, which gets the table's next X_I unless it has one. */
static int append(Table *t, const Record *r) {
    if (t->n == MAXROWS) return fail("Tabela %s jest pełna", t->name);
    Record *row = calloc(1, sizeof *row);
    rec_copy(row, r);
    if (!rec_get(row, "X_I")) {
        char id[16];
        snprintf(id, sizeof id, "%d", t->next_id++);
        rec_set(row, "X_I", id);
    }
    t->rows[t->n++] = row;
    return 1;
}

static void print_record(const Table *t, const Record *r) {
    printf("%s:", t->name);
    for (int i = 0; i < r->n; i++) printf(" %s=%s;", r->name[i], r->value[i]);
    printf("\n");
    fflush(stdout);
}

/* Seeds one row for each value, the values separated by '|'. */
static void seed(const char *name, const char *field, const char *values) {
    char buf[256];
    Record r = {0};
    snprintf(buf, sizeof buf, "%s", values);
    for (char *v = strtok(buf, "|"); v; v = strtok(NULL, "|")) {
        rec_set(&r, field, v);
        append(table(name), &r);
    }
    rec_clear(&r);
}

static void reset(void) {
    for (int h = 1; h <= MAXHANDLES; h++) { rec_clear(&cursors[h].buf); cursors[h].used = 0; }
    for (int i = 0; i < ntables; i++) {
        for (int j = 0; j < tables[i].n; j++) { rec_clear(tables[i].rows[j]); free(tables[i].rows[j]); }
        free(tables[i].name);
    }
    ntables = 0;
}

static Cursor *cursor(int h) {
    if (h < 1 || h > MAXHANDLES || !cursors[h].used) { fail("Niepoprawny uchwyt tabeli: %d", h); return NULL; }
    return &cursors[h];
}

static int visible(const Cursor *c, const Record *r) {
    if (!c->filtered) return 1;
    const char *v = rec_get(r, c->filter_field);
    double x = v ? atof(v) : 0;
    return c->filter_op == '<' ? x < c->filter_value : c->filter_op == '>' ? x > c->filter_value : x == c->filter_value;
}

static void move_first(Cursor *c) {
    c->cur = -1;
    for (int i = 0; i < c->t->n && c->cur < 0; i++)
        if (visible(c, c->t->rows[i])) c->cur = i;
}

/* A product's stock is its field Stan. An item above it is kept, and the warning is the
   post's failure. */
static int check_stock(const Record *item) {
    const char *id = rec_get(item, "X_IAsort"), *ile = rec_get(item, "Ile");
    Table *products = table("ASORTYMENTY");
    double stock = 0;
    for (int i = 0; i < products->n && id; i++)
        if (!strcmp(rec_get(products->rows[i], "X_I"), id)) {
            const char *stan = rec_get(products->rows[i], "Stan");
            stock = stan ? atof(stan) : 0;
            break;
        }
    if (ile && atof(ile) > stock) return fail("Brak towaru w magazynie");
    return 1;
}

int ApiLoginUser(int mod, const char *firma, const char *user, const char *password, void *window, int message) {
    /* The real host keeps the window and message to ask for a logout; this stand-in never asks. */
    (void)password; (void)window; (void)message;
    if (!firma || !*firma) return fail("Nie podano nazwy firmy.");
    if (!user || !*user) return fail("Nie podano nazwy użytkownika.");
    reset();
    module = mod;
    logged_in = 1;
    seed("WALUTY", "Nazwa", "PLN|EUR");
    seed("FORMY PŁATNOŚCI", "Forma", "przelew|gotówka");
    seed("JEDNOSTKI", "Jednostka", "szt|kg");
    seed("VAT", "Vat_proc", "23|8");
    seed("GRUPY ASORTYMENTOWE", "Grupa", "Towary|Usługi");
    seed("REJESTRY KSIĘGOWE", "Nazwa", "Sprzedaż");
    seed("CENY ASORTYMENTÓW", "Netto", "0");
    seed("PŁATNOŚCI (faktury)", "Paid", "0");
    seed("PŁATNOŚCI (księga)", "Paid", "0");
    return 1;
}

int ApiLogout(void) {
    reset();
    logged_in = 0;
    return 1;
}

const char *ApiGetLastError(void) { return last_error; }

/* The filter is one comparison with a number, such as "(X_I<0)" or "(A.X_I<0)". The sort is
   not applied: records keep the order in which they were posted. */
int ApiTableOpen(const char *name, int read_only, const char *filter, const char *sort) {
    (void)sort;
    if (!logged_in) return fail("Użytkownik nie jest zalogowany.");
    Table *t = table(name);
    if (!t) return fail("Za dużo tabel: %s", name);
    for (int h = 1; h <= MAXHANDLES; h++) {
        Cursor *c = &cursors[h];
        if (c->used) continue;
        c->t = t;
        c->read_only = read_only;
        c->state = BROWSE;
        c->filtered = filter && *filter;
        if (c->filtered) {
            char field[64];
            if (sscanf(filter, " ( %63[^<>= ] %c %lf )", field, &c->filter_op, &c->filter_value) != 3)
                return fail("Nieobsługiwany filtr: %s", filter);
            const char *dot = strchr(field, '.');
            snprintf(c->filter_field, sizeof c->filter_field, "%s", dot ? dot + 1 : field);
        }
        c->used = 1;
        move_first(c);
        return h;
    }
    return fail("Za dużo otwartych tabel.");
}

int ApiTableClose(int h) {
    Cursor *c = cursor(h);
    if (!c) return 0;
    rec_clear(&c->buf);
    c->used = 0;
    return 1;
}

static int begin(int h, int state) {
    Cursor *c = cursor(h);
    if (!c) return 0;
    if (c->read_only) return fail("Tabela %s jest otwarta tylko do odczytu.", c->t->name);
    if (c->state != BROWSE) return fail("Tabela %s jest już w trybie edycji.", c->t->name);
    if (state == EDIT && c->cur < 0) return fail("Brak rekordu do edycji w tabeli %s.", c->t->name);
    if (state == EDIT) rec_copy(&c->buf, c->t->rows[c->cur]);
    else rec_clear(&c->buf);
    c->state = state;
    return 1;
}

int ApiTableInsert(int h) { return begin(h, INSERT); }

int ApiTableEdit(int h) { return begin(h, EDIT); }

int ApiTablePost(int h) {
    Cursor *c = cursor(h);
    if (!c) return 0;
    if (c->state == BROWSE) return fail("Tabela %s nie jest w trybie edycji.", c->t->name);
    if (c->state == EDIT) rec_copy(c->t->rows[c->cur], &c->buf);
    else if (!append(c->t, &c->buf)) return 0;
    else c->cur = c->t->n - 1;
    c->state = BROWSE;
    print_record(c->t, c->t->rows[c->cur]);
    return strcasecmp(c->t->name, "POZYCJE FAKTUR") ? 1 : check_stock(c->t->rows[c->cur]);
}

int ApiTableCancel(int h) {
    Cursor *c = cursor(h);
    if (!c) return 0;
    rec_clear(&c->buf);
    c->state = BROWSE;
    return 1;
}

int ApiTableFirst(int h) {
    Cursor *c = cursor(h);
    if (!c) return 0;
    move_first(c);
    return 1;
}

/* Moves to the first record whose fields, named in fields separated by ';', hold the values.
   Returns 1 when found, 0 when not, -1 on an error. */
int ApiTableLocate(int h, const char *fields, const char **values, int count, int case_insensitive) {
    Cursor *c = cursor(h);
    if (!c) return -1;
    char names[256], *field[16];
    int n = 0;
    snprintf(names, sizeof names, "%s", fields);
    for (char *f = strtok(names, ";"); f && n < 16; f = strtok(NULL, ";")) field[n++] = f;
    if (n != count) { fail("Pola %s nie odpowiadają %d wartościom.", fields, count); return -1; }
    for (int i = 0; i < c->t->n; i++) {
        int k = 0;
        for (; k < n && visible(c, c->t->rows[i]); k++) {
            const char *v = rec_get(c->t->rows[i], field[k]);
            if (!v || (case_insensitive ? strcasecmp(v, values[k]) : strcmp(v, values[k]))) break;
        }
        if (k == n) { c->cur = i; return 1; }
    }
    return 0;
}

static int set_field(int h, const char *field, const char *value) {
    Cursor *c = cursor(h);
    if (!c) return 0;
    if (c->state == BROWSE) return fail("Tabela %s nie jest w trybie edycji: nie można ustawić pola %s.", c->t->name, field);
    return rec_set(&c->buf, field, value ? value : "");
}

int ApiSetFieldAsString(int h, const char *field, const char *value) { return set_field(h, field, value); }

int ApiSetFieldAsBoolean(int h, const char *field, int value) { return set_field(h, field, value ? "True" : "False"); }

int ApiSetFieldAsInteger(int h, const char *field, int value) {
    char s[16];
    snprintf(s, sizeof s, "%d", value);
    return set_field(h, field, s);
}

int ApiSetFieldAsFloat(int h, const char *field, double value) {
    char s[32];
    snprintf(s, sizeof s, "%.15g", value);
    return set_field(h, field, s);
}

/* The date comes as an OLE Automation date: days since 1899-12-30. */
int ApiSetFieldAsDate(int h, const char *field, double value) {
    time_t t = ((time_t)value - 25569) * 86400;
    struct tm tm;
    char s[16];
    gmtime_r(&t, &tm);
    strftime(s, sizeof s, "%Y-%m-%d", &tm);
    return set_field(h, field, s);
}

/* Sets the field to the X_I of the lookup table's record whose lookup field holds the value. */
int ApiSetLookupField(int h, const char *field, int lookup, const char *lookup_field, const char *value) {
    const char *values[1] = {value ? value : ""};
    int k = ApiTableLocate(lookup, lookup_field, values, 1, 0);
    if (k < 0) return 0;
    Cursor *l = cursor(lookup);
    if (!k) return fail("Brak wartości '%s' w polu %s tabeli %s.", values[0], lookup_field, l->t->name);
    return set_field(h, field, rec_get(l->t->rows[l->cur], "X_I"));
}

int ApiSetDates(double date_from, double date_to, int year, int month) {
    (void)date_from; (void)date_to;
    if (month < 1 || month > 12) return fail("Niepoprawny miesiąc okresu: %d.", month);
    period_year = year;
    period_month = month;
    return 1;
}

int ApiKontrRequeryAddTables(void) { return 1; }

int ApiFakturyUpdateTotals(void) { return 1; }

int ApiPelnaKsiegowosc(void) { return logged_in && module == 0; }

/* Posts a FAKTURY record for each Faktura element under the root, its child elements as fields. */
int ApiImportFakturFromXML(const char *file) {
    if (!logged_in) { fail("Użytkownik nie jest zalogowany."); return 1; }
    xmlDocPtr doc = xmlReadFile(file, NULL, XML_PARSE_NOERROR | XML_PARSE_NOWARNING);
    if (!doc) { fail("Nie można odczytać pliku XML %s.", file); return 1; }
    Table *t = table("FAKTURY");
    int n = 0;
    for (xmlNodePtr f = xmlDocGetRootElement(doc)->children; f; f = f->next) {
        if (f->type != XML_ELEMENT_NODE || xmlStrcmp(f->name, BAD_CAST "Faktura")) continue;
        Record r = {0};
        for (xmlNodePtr e = f->children; e; e = e->next) {
            if (e->type != XML_ELEMENT_NODE) continue;
            xmlChar *text = xmlNodeGetContent(e);
            rec_set(&r, (const char *)e->name, (const char *)text);
            xmlFree(text);
        }
        if (append(t, &r)) { print_record(t, t->rows[t->n - 1]); n++; }
        rec_clear(&r);
    }
    xmlFreeDoc(doc);
    if (!n) { fail("Plik %s nie zawiera faktur.", file); return 2; }
    return 0;
}
