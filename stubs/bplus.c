/*
 * Stand-in for the interpreter host's native library bplus.dw6 (BPWSysCreateWidget,
 * BPWSysSetEvents), which is not part of the project and not rebuilt.
 *
 * BPWSysCreateWidget hands out widget IDs counting up from 1; BPWSysSetEvents records which
 * system widget delivers the events of a widget.
 */
#include <pthread.h>

#define MAX_WIDGET_ID 32767                 /* IDs are 16-bit signed on the host side */

static short lastWidgetID;
static short eventSource[MAX_WIDGET_ID + 1]; /* widget ID -> system widget ID */
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

/* lpName is the creation expression and hParent the parent's ID (0: a new top-level window);
 * the host would use them to build its side of the widget. Returns 0 once the IDs run out. */
short BPWSysCreateWidget(const char *lpName, short hParent)
{
    short id = 0;
    (void)lpName; (void)hParent;
    pthread_mutex_lock(&lock);
    if (lastWidgetID < MAX_WIDGET_ID) id = ++lastWidgetID;
    pthread_mutex_unlock(&lock);
    return id;
}

int BPWSysSetEvents(short sysWidgetID, short widgetID)
{
    if (widgetID <= 0) return 0;
    pthread_mutex_lock(&lock);
    eventSource[widgetID] = sysWidgetID;
    pthread_mutex_unlock(&lock);
    return 0;
}
