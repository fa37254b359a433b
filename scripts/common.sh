# Steps shared by the test and start commands (sourced, not run).
set -euo pipefail
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
RUN=$ROOT/.run
export MONO_IOMAP=all

# Installs what a fresh Debian machine lacks, builds the native stand-in and every project.
setup() {
    local missing=()
    command -v mono >/dev/null || missing+=(mono-devel)
    command -v Xvfb >/dev/null || missing+=(xvfb)
    command -v xauth >/dev/null || missing+=(xauth)
    [ -d /usr/share/fonts/opentype/ipafont-gothic ] || missing+=(fonts-ipafont-gothic)
    if [ ${#missing[@]} -gt 0 ]; then
        apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${missing[@]}" >/dev/null
    fi
    mkdir -p "$ROOT/.build" ~/.mono
    gcc -shared -fPIC -O2 -o "$ROOT/.build/libwinapi.so" "$ROOT/stubs/winapi/winapi.c"
    cat > ~/.mono/config <<CONF
<configuration>
  <dllmap dll="i:kernel32.dll" target="$ROOT/.build/libwinapi.so"/>
  <dllmap dll="i:user32.dll" target="$ROOT/.build/libwinapi.so"/>
</configuration>
CONF
    dotnet build "$ROOT/Project.slnx" -nologo -v q
}

# Starts Xvfb on a free display when no display is set.
display() {
    if [ -z "${DISPLAY:-}" ]; then
        local n=99
        while [ -e /tmp/.X$n-lock ]; do n=$((n + 1)); done
        Xvfb :$n -screen 0 1280x1024x24 >/dev/null 2>&1 &
        export DISPLAY=:$n
        sleep 1
    fi
}

# Writes one registry key of the stand-in installation as Mono keeps it (values.xml).
# reg_write 'Software\X\Y' name type value [name type value ...]
reg_write() {
    local dir="$MONO_REGISTRY_PATH/LocalMachine/$(printf '%s' "$1" | tr 'A-Z\\' 'a-z/')"
    shift
    mkdir -p "$dir"
    {
        echo '<values>'
        while [ $# -gt 0 ]; do echo "<value name=\"$1\" type=\"$2\">$3</value>"; shift 3; done
        echo '</values>'
    } > "$dir/values.xml"
}

# Lays out the stand-in installation under .run as the product's installer would.
install_layout() {
    local bin=$RUN/WinBird/Bin
    export MONO_REGISTRY_PATH=$RUN/registry XDG_DESKTOP_DIR=$RUN/Desktop XDG_DATA_HOME=$RUN/local
    rm -rf "$bin"
    mkdir -p "$bin" "$XDG_DESKTOP_DIR" "$XDG_DATA_HOME"
    cp -r "$ROOT"/003_wbWSupdateZ/src/bin/Debug/net48/. "$bin"/
    cp "$ROOT"/stubs/wbUSBsys/bin/Debug/net48/wbUSBsys.exe "$bin"/
    reg_write 'Software\STUD\wbWorkSS\Control' Version string 'Ver 5.1'
}
