#!/bin/sh
# Starts the setup wizard (001_CreateVDir) in the working folder run/setup, made from the sample
# in stubs/sample on the first start and kept after that (delete run/ to start afresh).
# Under Xvfb where there is no display.
top=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$top/run"
[ -d "$top/run/setup" ] || cp -r "$top/stubs/sample" "$top/run/setup"
[ -f "$top/run/repository.xml" ] || cp "$top/stubs/sample/cms/repository.xml" "$top/run/repository.xml"
cd "$top/run/setup" || exit 1
export REGISTRY_ROOT="$PWD/registry" IIS_METABASE="$PWD/metabase" PATH="$top/stubs:$PATH"
export CMS_REPOSITORY="${CMS_REPOSITORY:-$top/run/repository.xml}"
if [ -n "$DISPLAY" ]; then exec mono "$top/001_CreateVDir/src/bin/CreateVDir.exe"; fi
exec xvfb-run -a mono "$top/001_CreateVDir/src/bin/CreateVDir.exe"
