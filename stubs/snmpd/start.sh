#!/bin/bash
# Starts the printer's stand-in (Debian's snmpd with stubs/snmpd/snmpd.conf) in the background on
# 127.0.0.1:16161, unless something answers there already. Its pid, log and state go to
# ${SNMPD_RUN:-/tmp/printer-snmpd}; stop it with: kill "$(cat /tmp/printer-snmpd/snmpd.pid)".
set -e
here="$(cd "$(dirname "$0")" && pwd)"
run="${SNMPD_RUN:-/tmp/printer-snmpd}"
ask() { snmpget -v2c -c public -t 1 -r 0 -Oqv 127.0.0.1:16161 1.3.6.1.2.1.1.5.0 >/dev/null 2>&1; }
ask && exit 0
mkdir -p "$run"
SNMP_PERSISTENT_DIR="$run" MIBS="" /usr/sbin/snmpd -C -c "$here/snmpd.conf" -p "$run/snmpd.pid" -Lf "$run/snmpd.log" -I -smux,hr_device,hr_proc,hr_network,hr_print,hr_disk,hr_partition,hr_filesys
for i in $(seq 1 50); do ask && exit 0; sleep 0.2; done
echo "snmpd did not answer on 127.0.0.1:16161; see $run/snmpd.log" >&2
exit 1
