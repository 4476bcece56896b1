# Sourced by test.sh and start.sh: installs what is missing (as root) and builds the serial-line
# stand-in, serialshim.so.
pkgs="mono-devel libmono-system-windows-forms4.0-cil xvfb xauth socat"
dpkg -s $pkgs > /dev/null 2>&1 || { apt-get update && apt-get install -y $pkgs; }
gcc -shared -fPIC -o stubs/serialshim.so stubs/serialshim.c -ldl
