#!/bin/sh
# Stand-in for the external player (TheaterTek, found through HKCR
# TheaterTek.playback\shell\open\command): records the arguments it was started with, one call a
# line, in the file beside it named like it plus ".log".
printf '%s\n' "$*" >> "$0.log"
