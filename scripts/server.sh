#!/bin/bash
# Starts the server: the private MariaDB (scripts/db.sh) and the web host (stubs/WebHost) serving the
# site 022_ConnectivityWebServices/site under /AutodeskDM/Services on 127.0.0.1, port
# BACKEND_WEB_PORT (default 8280). Builds the site's assemblies into site/bin first unless
# BACKEND_NO_BUILD is set. Runs in the foreground; Ctrl+C stops the web host (MariaDB keeps running).
set -e
ROOT="$(cd "$(dirname "$0")/.." && pwd)"
cd "$ROOT"
PORT="${BACKEND_WEB_PORT:-8280}"
SITE="$ROOT/022_ConnectivityWebServices/site"
if [ -z "$BACKEND_NO_BUILD" ]; then
  for proj in 022_ConnectivityWebServices/Connectivity.Web.Services.csproj 021_ConnectivityWebServices/Connectivity.Web.Services.Content.csproj 023_ConnectivityWebServicesObjects/Connectivity.Web.Services.Objects.csproj stubs/ComponentService/ComponentService.csproj stubs/WebHost/WebHost.csproj; do
    dotnet build "$proj" -v q -nologo >/dev/null || { dotnet build "$proj" -v q -nologo; exit 1; }
  done
fi
scripts/db.sh
# The site reaches the database through connectivity.core/database/server in its web.config.
grep -q "value=\"127.0.0.1,${BACKEND_DB_PORT:-3330}\"" "$SITE/web.config" || \
  echo "warning: $SITE/web.config names another database port than ${BACKEND_DB_PORT:-3330}" >&2
echo "Base URL: http://127.0.0.1:$PORT/AutodeskDM/Services/"
exec mono stubs/WebHost/bin/Debug/WebHost.exe --site "$SITE" --port "$PORT"
