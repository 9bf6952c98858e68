#!/usr/bin/env bash
# Builds PelviVan and its stand-ins, starts the licensing web service's stand-in on 127.0.0.1,
# points both URL settings at it through PelviVan.exe.config, puts the WMI stand-in beside the
# program, and runs `mono PelviVan.exe` with the switch given. The stand-in stops when it ends.
# Usage: ./start.sh [/Licensing|/UpdateLK|/CheckNow]   (needs a display, e.g. Xvfb)
cd "$(dirname "$0")" || exit 2
port=${PELVIVAN_STANDIN_PORT:-8731}
for p in src/PelviVan.vbproj stubs/LicensingService/LicensingService.vbproj stubs/Wmi/Wmi.vbproj; do
    dotnet build "$p" -nologo -v q || exit 1
done
out=src/bin/Debug/net48
cp stubs/Wmi/bin/Debug/net48/Wmi.dll "$out/"
[ -f "$out/SmsProvider.txt" ] || cp stubs/Wmi/SmsProvider.txt "$out/"
url="http://127.0.0.1:$port/ESInfo.svc"
section='<configSections><sectionGroup name="applicationSettings" type="System.Configuration.ApplicationSettingsGroup, System"><section name="PelviVan.My.MySettings" type="System.Configuration.ClientSettingsSection, System" /></sectionGroup></configSections>'
settings="<applicationSettings><PelviVan.My.MySettings><setting name=\"PelviVan_ESInfo_ESInfo\" serializeAs=\"String\"><value>$url</value></setting><setting name=\"PelviVan_ESInfo_PELVITIA_ESInfo\" serializeAs=\"String\"><value>$url</value></setting></PelviVan.My.MySettings></applicationSettings>"
sed -i -e 's#<configSections>.*</applicationSettings>##' -e "s#<configuration>#<configuration>$section$settings#" "$out/PelviVan.exe.config"
mono stubs/LicensingService/bin/Debug/net48/LicensingService.exe "$port" "${PELVIVAN_NEWEST_VERSION:-2.0.0.0}" &
standin=$!
trap 'kill $standin 2>/dev/null' EXIT
sleep 1
cd "$out" && mono PelviVan.exe "$@"
