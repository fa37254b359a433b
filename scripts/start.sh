#!/usr/bin/env bash
# The start command: bash scripts/start.sh update   (the update checker, 003)
source "$(dirname "$0")/common.sh"
setup
display
install_layout
bin=$RUN/WinBird/Bin
case "${1:-}" in
update)
    port=${UPDATE_PORT:-8765}
    python3 -m http.server --bind 127.0.0.1 "$port" --directory "$ROOT/stubs/update-server" >/dev/null 2>&1 &
    server=$!
    trap 'kill $server' EXIT
    sed -i "s|https://www.vendor-update.example/download/wbws/update/|http://127.0.0.1:$port/download/wbws/update/|" "$bin/wbWSupdateZ.exe.config"
    cd "$bin" && mono wbWSupdateZ.exe
    ;;
*)
    echo "usage: bash scripts/start.sh update" >&2
    exit 2
    ;;
esac
