#!/usr/bin/env bash
# Stand-in for the Active Directory domain controller: starts Debian's OpenLDAP server
# (slapd) for corp.local on ldap://127.0.0.1:389/, on a fresh database loaded from the
# LDIF given as argument, else from the sample corp.ldif. Run it as root.
set -euo pipefail
stubs=$(cd "$(dirname "$0")" && pwd)
ldif=$(realpath "${1:-$stubs/corp.ldif}")
data=${TMPDIR:-/tmp}/adou2group-directory

if [ -f "$data/slapd.pid" ]; then
  pid=$(cat "$data/slapd.pid")
  kill "$pid" 2>/dev/null || true
  while kill -0 "$pid" 2>/dev/null; do sleep 0.1; done
fi
rm -rf "$data"
mkdir -p "$data/db"
sed -e "s|@STUBS@|$stubs|g" -e "s|@DATA@|$data|g" "$stubs/slapd.conf" > "$data/slapd.conf"
slapadd -q -f "$data/slapd.conf" -l "$ldif"

grep -qE '^127\.0\.0\.1[[:space:]].*\bcorp\.local\b' /etc/hosts || echo '127.0.0.1 corp.local' >> /etc/hosts
slapd -f "$data/slapd.conf" -h ldap://127.0.0.1:389/
for i in $(seq 50); do
  ldapsearch -x -H ldap://127.0.0.1:389/ -b DC=corp,DC=local -s base >/dev/null 2>&1 && exit 0
  sleep 0.1
done
echo "slapd did not answer on ldap://127.0.0.1:389/" >&2
exit 1
