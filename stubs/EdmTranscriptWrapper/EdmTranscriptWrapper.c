/* Stands in for EdmTranscriptWrapper.dll, the add-in's native transcript helper: keeps each change processor's callbacks and runs them as the host's transcript does. */
#include <stdlib.h>

typedef void (*OnExecute)(void *document, void *context);
typedef void (*OnReadFromScript)(void *document, void *inputs, void *context);
typedef void *(*OnWriteToScript)(void *document, void *context);
typedef void (*OnTerminate)(void);
/* The host's recorder: gets the processor's id and what it wrote to the script (a BSTR, or null). */
typedef void (*Recorder)(int processorId, void *script);

/* The host's ChangeProcessorObject as the managed side lays it out. */
typedef struct
{
    int id;
} ChangeProcessorObject;

typedef struct Processor
{
    int id;
    OnExecute execute;
    OnReadFromScript read;
    OnWriteToScript write;
    OnTerminate terminate;
    struct Processor *next;
} Processor;

static Processor *processors;
static int wrappers;
static Recorder recorder;

static Processor **find(int id)
{
    Processor **p = &processors;
    while (*p && (*p)->id != id)
        p = &(*p)->next;
    return p;
}

static void drop(int id)
{
    Processor **p = find(id);
    if (*p)
    {
        Processor *gone = *p;
        *p = gone->next;
        free(gone);
    }
}

void CreateChangeProcessorWrapper(void)
{
    wrappers++;
}

/* The last add-in gone: its processors' callbacks go with it. */
void DeleteChangeProcessorWrapper(void)
{
    if (wrappers > 0 && --wrappers > 0)
        return;
    while (processors)
        drop(processors->id);
}

void TranscriptCallBacks(ChangeProcessorObject *t, OnExecute f1, OnReadFromScript f2, OnWriteToScript f3, OnTerminate f4)
{
    Processor **p;
    if (!t)
        return;
    p = find(t->id);
    if (!*p)
    {
        *p = calloc(1, sizeof(Processor));
        if (!*p)
            return;
        (*p)->id = t->id;
    }
    (*p)->execute = f1;
    (*p)->read = f2;
    (*p)->write = f3;
    (*p)->terminate = f4;
}

/* Runs a change as the user made it: execute; while the host records, what the request writes to the script; terminate. */
void TranscriptExecute(ChangeProcessorObject *t)
{
    Processor *p;
    if (!t || !(p = *find(t->id)))
        return;
    if (p->execute)
        p->execute(NULL, NULL);
    if (recorder && p->write)
        recorder(p->id, p->write(NULL, NULL));
    if (p->terminate)
        p->terminate();
    drop(t->id);
}

/* Host side: the recorder to hand each executed change's script to, or null to stop recording. */
void TranscriptRecorder(Recorder r)
{
    recorder = r;
}

/* Host side: replays a recorded change on the processor its definition's OnReplay returned: read the
   recorded inputs, execute, terminate. 0 when no callbacks are known for that processor. */
int TranscriptReplay(int processorId, void *inputs)
{
    Processor *p = *find(processorId);
    if (!p)
        return 0;
    if (p->read)
        p->read(NULL, inputs, NULL);
    if (p->execute)
        p->execute(NULL, NULL);
    if (p->terminate)
        p->terminate();
    drop(processorId);
    return 1;
}
