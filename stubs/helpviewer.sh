#!/bin/sh
# Stand-in for a help viewer: the program that Mono's Help.ShowHelp(control, file) and
# Help.ShowHelp(control, file, keyword) start, named by the MONO_HELP_VIEWER environment variable.
# Mono passes one argument, "FILE" or "FILE::/TOPIC". This appends one line
# "HELP <file> <topic>" (any further arguments after it) to the file named by $HELP_VIEWER_LOG,
# or prints it to stderr when that is not set.
file=${1-}
topic=
case $file in
    *::*) topic=${file#*::}; topic=${topic#/}; file=${file%%::*} ;;
esac
[ $# -gt 0 ] && shift
line="HELP $file${topic:+ $topic}${*:+ $*}"
if [ -n "${HELP_VIEWER_LOG-}" ]; then
    printf '%s\n' "$line" >> "$HELP_VIEWER_LOG"
else
    printf '%s\n' "$line" >&2
fi
