#!/bin/sh
# Stand-in for the games themselves: stubs/start copies it as MOHAA.exe, moh_spearhead.exe,
# moh_breakthrough.exe and mohpa.exe into the game folder. It records which one was started,
# in which working folder and with which arguments, in launched.txt in that folder.
echo "$(basename "$0") in $(pwd) with: $*" >> launched.txt
