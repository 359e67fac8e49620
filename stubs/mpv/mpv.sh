#!/bin/sh
# Stand-in for the outside player core\mpv.exe that the key player starts: it hands the same
# arguments on to the system's mpv (Debian package mpv). The key player's build copies it to
# core/mpv.exe in its output folder; Mono first looks for the program under the very name
# core\mpv.exe there, so the build also links that name to it.
exec mpv "$@"
