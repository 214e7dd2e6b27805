#!/usr/bin/env bash
# Builds the stand-ins of stubs/ into stubs/build/ and writes stubs/build/mono-config, a copy
# of /etc/mono/config whose dllmaps send "gdiplus" to libgdiplusexif.so, "kernel32" to
# libkernel32.so and "wininet.dll" to libwininet.so. Point MONO_CONFIG at it.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
out="$here/build"
mkdir -p "$out"
gcc -shared -fPIC -O2 -o "$out/libgdiplusexif.so" "$here/gdiplus_exif.c" /usr/lib/libgdiplus.so.0 -ldl
gcc -shared -fPIC -O2 -o "$out/libkernel32.so" "$here/kernel32.c"
gcc -shared -fPIC -O2 -o "$out/libwininet.so" "$here/wininet.c"
sed -e "s#dll=\"gdiplus\" target=\"[^\"]*\"#dll=\"gdiplus\" target=\"$out/libgdiplusexif.so\"#" \
    -e "s#dll=\"gdiplus.dll\" target=\"[^\"]*\"#dll=\"gdiplus.dll\" target=\"$out/libgdiplusexif.so\"#" \
    -e "s#</configuration>#\t<dllmap dll=\"kernel32\" target=\"$out/libkernel32.so\"/>\n\t<dllmap dll=\"wininet.dll\" target=\"$out/libwininet.so\"/>\n</configuration>#" \
    /etc/mono/config > "$out/mono-config"
