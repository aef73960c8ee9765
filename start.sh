#!/usr/bin/env bash
# Builds mymovies.exe, lays out its install folder (the build output: settings, localization,
# images, Covers, Photos and a new mymovies.mdb), points the registry's InstallPath at it, starts
# the lookup web sites' stand-in and then the program under Mono (without a display, under Xvfb with a
# window manager, which activates the form).
cd "$(dirname "$0")"
dotnet build src/App.vbproj -nologo -v q || exit 1
dotnet build stubs/Web/Web.vbproj -nologo -v q || exit 1
install=$PWD/src/bin/Debug/net48/
export MONO_IOMAP=all LANG=C.UTF-8 MONO_REGISTRY_PATH=${MONO_REGISTRY_PATH:-$HOME/.mymovies-registry}
csharp -e 'Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\\My Movies").SetValue("InstallPath", "'"$install"'");'
port=${WEBSTUB_PORT:-8079}
mono stubs/Web/bin/Debug/net48/WebStub.exe "$port" & web=$!
trap 'kill $web' EXIT
export http_proxy=http://127.0.0.1:$port
if [ -n "${DISPLAY:-}" ]; then mono "$install"mymovies.exe; else xvfb-run -a -s "-screen 0 1280x1024x24" sh -c 'openbox & sleep 1; exec mono "$0"mymovies.exe' "$install"; fi
