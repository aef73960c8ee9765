#!/bin/sh
# Stand-in for the image mount program (Daemon Tools, config key D-Tools): records the arguments
# it was started with, one call a line, in the file beside it named like it plus ".log".
printf '%s\n' "$*" >> "$0.log"
