# Steps shared by the test and start commands (sourced, not run).
set -euo pipefail
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
RUN=$ROOT/.run
export MONO_IOMAP=all
# Processes that the command started (Xvfb, the update server) end with it.
CLEANUP=()
trap 'kill "${CLEANUP[@]}" 2>/dev/null || true' EXIT

# Installs what a fresh Debian machine lacks, builds the native stand-in and every project.
setup() {
    local missing=()
    command -v mono >/dev/null || missing+=(mono-devel)
    command -v csharp >/dev/null || missing+=(mono-csharp-shell)
    command -v gcc >/dev/null || missing+=(gcc)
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
        CLEANUP+=($!)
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
    reg_write 'Software\STUD\wbWorkSS\Control' Version string 'Ver 5.1' Attest string 1 Memory string 1
    console_layout "$bin"
    usb_memories
}

# Two plugged-in USB memories of the WMI stand-in (a folder each, with its serial number, maker and
# model in the .usb file beside it). An ejected memory is plugged in again.
usb_memories() {
    export WB_USB_ROOT=$RUN/usb
    local n
    for n in 1 2; do
        mkdir -p "$WB_USB_ROOT/STICK$n"
        rm -f "$WB_USB_ROOT/STICK$n.usb.ejected"
        printf 'SerialNumber=WB000000000%s\nManufacturer=Generic\nModel=USB Flash Disk %s\n' $n $n > "$WB_USB_ROOT/STICK$n.usb"
    done
}

# The console's part (002): briroZa.exe with the Jet library, fff.dat holding a neutral product
# name encrypted as decryptProduct reads it (RC2, zero IV, key = MD5 of the password), the client's
# registry value, the notepad.exe stand-in, and the file server \\localhost\wbWorkSS$, which
# MONO_IOMAP maps to /localhost/wbWorkSS$.
console_layout() {
    cp -r "$ROOT"/002_briroZa/src/bin/Debug/net48/. "$1"/
    cp "$ROOT"/stubs/notepad/notepad.exe "$1"/
    FFF="$1/fff.dat" csharp -e 'var k = new System.Security.Cryptography.MD5CryptoServiceProvider().ComputeHash(System.Text.Encoding.UTF8.GetBytes("Win Bird")); var r = new System.Security.Cryptography.RC2CryptoServiceProvider { Key = k, IV = new byte[8] }; var n = System.Text.Encoding.GetEncoding(932).GetBytes("管理コンソール"); System.IO.File.WriteAllBytes(System.Environment.GetEnvironmentVariable("FFF"), r.CreateEncryptor().TransformFinalBlock(n, 0, n.Length));'
    reg_write 'Software\STUD\wbWorkSS\Client' Attest string 1
    mkdir -p '/localhost/wbWorkSS$/Env'
}
