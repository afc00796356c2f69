# Host set-up shared by run.sh and test.sh (sourced): Mono's time zones and path mapping.
# Mono on Linux knows only the IANA zones; the code and its data use Windows ids. TZDIR points at a
# folder with every IANA entry plus the Windows ids, and Mono lists the ids of its zone.tab.
tzmap='W. Europe Standard Time=Europe/Berlin
Central Europe Standard Time=Europe/Budapest
Central European Standard Time=Europe/Warsaw
Romance Standard Time=Europe/Paris
GMT Standard Time=Europe/London
Greenwich Standard Time=Atlantic/Reykjavik
E. Europe Standard Time=Europe/Chisinau
FLE Standard Time=Europe/Kiev
GTB Standard Time=Europe/Bucharest
Russian Standard Time=Europe/Moscow
Eastern Standard Time=America/New_York
Central Standard Time=America/Chicago
Mountain Standard Time=America/Denver
Pacific Standard Time=America/Los_Angeles
China Standard Time=Asia/Shanghai
Tokyo Standard Time=Asia/Tokyo
India Standard Time=Asia/Kolkata
AUS Eastern Standard Time=Australia/Sydney'
tzdir=${TZDIR_GALNETIX:-/tmp/galnetix-zoneinfo}
if [ ! -e "$tzdir/zone.tab.done" ]; then
  mkdir -p "$tzdir"
  for f in /usr/share/zoneinfo/*; do ln -sfn "$f" "$tzdir/$(basename "$f")"; done
  rm -f "$tzdir/zone.tab" && cp /usr/share/zoneinfo/zone.tab "$tzdir/zone.tab"
  while IFS='=' read -r win iana; do
    ln -sfn "/usr/share/zoneinfo/$iana" "$tzdir/$win"
    printf '??\t+0000+00000\t%s\n' "$win" >> "$tzdir/zone.tab"
  done <<< "$tzmap"
  touch "$tzdir/zone.tab.done"
fi
# The code's own fallback zone is the server's local zone.
export TZDIR=$tzdir MONO_IOMAP=all TZ=${TZ:-W. Europe Standard Time}
