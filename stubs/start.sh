#!/bin/bash
# Starts the Windows Forms sync program here with its stand-ins: builds, makes the loopback HTTPS
# certificate, starts the portal stand-in (and on port+1 the update host's proxy), seeds Mono's registry
# with the Windows keys Form1_Load reads, puts explorer.exe / msiexec stand-ins on PATH, points
# the program's `server` setting at the portal, gives the QuickBooks stand-in a working copy of its company file, then runs App.exe
# on the display (Xvfb when there is none). The portal stops when the program ends.
# Usage: stubs/start.sh [port]   (env: PORTAL_DATA, QB_COMPANY_FILE, MONO_REGISTRY_PATH, DISPLAY)
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
port=${1:-8443}
work=$HOME/.cache/sync-stubs
mkdir -p "$work/bin"

# 1. build
dotnet build "$root/stubs/Portal/Portal.vbproj" -nologo -v q
dotnet build "$root/LordeVo/src/App.vbproj" -nologo -v q || echo "start.sh: App.vbproj does not build" >&2

# 2. certificate, 3. portal
ca=$(bash "$root/stubs/Portal/make-cert.sh" "$port")
pid=$(cat "$work/portal.pid" 2>/dev/null || true)
if [ -n "$pid" ] && grep -q Portal.exe "/proc/$pid/cmdline" 2>/dev/null; then kill "$pid"; sleep 1; fi
mono "$root/stubs/Portal/bin/Debug/net48/Portal.exe" "$port" "${PORTAL_DATA:-$root/stubs/Portal/portal.xml}" "$((port + 1))" >"$work/portal.log" 2>&1 &
echo $! >"$work/portal.pid"
trap 'kill $(cat "$work/portal.pid") 2>/dev/null; rm -f "$work/portal.pid"' EXIT
for i in $(seq 30); do
  curl -s -o /dev/null --cacert "$ca" -d synckey= "https://localhost:$port/ws2/synch/authCheck.html" && break
  sleep 1
done
echo "portal stand-in: https://localhost:$port/, update host (HTTPS on port $((port + 2))) through http_proxy http://localhost:$((port + 1))/ (CA $ca, log $work/portal.log)"

# 4. QuickBooks stand-in company file (a working copy; adds and mods are written to it)
export QB_COMPANY_FILE=${QB_COMPANY_FILE:-$work/company.xml}
[ -f "$QB_COMPANY_FILE" ] || cp "$root/stubs/QuickBooks/company.xml" "$QB_COMPANY_FILE"

# 5. Mono's registry: HKLM lives in $MONO_REGISTRY_PATH/LocalMachine (default /etc/mono/registry),
#    one folder per key (lower case), its values in values.xml
if [ -z "$MONO_REGISTRY_PATH" ] && [ ! -w /etc/mono/registry ]; then export MONO_REGISTRY_PATH=$HOME/.mono/registry; fi
hklm=${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/software/microsoft
mkdir -p "$hklm/windows nt/currentversion" "$hklm/windows/currentversion"
printf '<values>\n<value name="ProductName"\ntype="string">Windows 7 Professional</value>\n<value name="PathName"\ntype="string">C:\\Windows</value>\n</values>\n' >"$hklm/windows nt/currentversion/values.xml"
printf '<values>\n<value name="CommonFilesDir"\ntype="string">C:\\Program Files\\Common Files</value>\n</values>\n' >"$hklm/windows/currentversion/values.xml"

# 6. stand-ins for the Windows programs the code starts
printf '#!/bin/sh\necho "explorer.exe stand-in: would open $*" >&2\n' >"$work/bin/explorer.exe"
printf '#!/bin/sh\necho "msiexec stand-in: would run msiexec $*" >&2\n' >"$work/bin/msiexec"
chmod +x "$work/bin/explorer.exe" "$work/bin/msiexec"
export PATH=$work/bin:$PATH

# 7. the program's `server` user setting. Mono keeps My.Settings (class My.MySettings) in
#    ~/.local/share/<AssemblyCompany>/App.exe_Url_<sha1 of the exe's file:// URL>/user.config
app=$(ls "$root"/LordeVo/src/bin/*/net48/App.exe 2>/dev/null | head -1)
if [ -n "$app" ]; then
  app=$(realpath "$app")
  company=$(monodis --customattr "$app" | sed -n 's/.*AssemblyCompanyAttribute.*(string) \["\(.*\)"\].*/\1/p' | head -1)
  hash=$(printf '%s' "file://$app" | sha1sum | cut -d' ' -f1)
  dir=$HOME/.local/share/${company:+$company/}App.exe_Url_$hash
  mkdir -p "$dir"
  cfg=$dir/user.config
  # Written anew each time (Mono's own saves can leave the file unreadable): the non-empty values
  # saved before are kept, the server one is replaced.
  kept=$([ -f "$cfg" ] && perl -0ne 'while (/(<setting name="(\w+)" serializeAs="String">\s*<value>([^<]+)<\/value>\s*<\/setting>)/g) { my ($s, $n, $v) = ($1, $2, $3); print "  $s\n" if $n ne "server" && $v =~ /\S/ }' "$cfg" || true)
  t='System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089'
  cat >"$cfg" <<EOF
<?xml version="1.0" encoding="utf-8"?>
<configuration>
  <configSections>
    <sectionGroup name="userSettings" type="System.Configuration.UserSettingsGroup, $t">
      <section name="My.MySettings" type="System.Configuration.ClientSettingsSection, $t" requirePermission="false" />
    </sectionGroup>
  </configSections>
  <userSettings><My.MySettings>
  <setting name="server" serializeAs="String"><value>localhost:$port</value></setting>
$kept
</My.MySettings></userSettings>
</configuration>
EOF
  echo "server setting: localhost:$port in $cfg"
fi

# 8. the program
export LANG=en_US.UTF-8 MONO_IOMAP=all
# the update dialog's download goes through the portal stand-in's update host; the portal itself is reached directly
export http_proxy=http://localhost:$((port + 1))/ no_proxy=localhost
[ -n "$app" ] || { echo "start.sh: no LordeVo/src/bin/*/net48/App.exe" >&2; exit 1; }
cd "$(dirname "$app")"
if [ -n "$DISPLAY" ]; then mono "$app"; else xvfb-run -a mono "$app"; fi
