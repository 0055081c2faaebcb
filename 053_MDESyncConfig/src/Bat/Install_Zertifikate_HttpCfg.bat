#!/bin/sh
# Stands in for the Windows URL reservation and certificate binding of http.sys (netsh http add
# urlacl / add sslcert), which do not exist here. Arguments: <user> <port>. The reservations are
# lines in the file named by URLACL_FILE (default <temp>/urlacl.txt).
[ -n "$1" ] && [ -n "$2" ] || { echo "usage: $0 user port" >&2; exit 1; }
file="${URLACL_FILE:-${TMPDIR:-/tmp}/urlacl.txt}"
touch "$file" || exit 1
grep -q "^https://+:$2/ " "$file" && { echo "URL reservation add failed, Error: 183 (https://+:$2/ already reserved)" >&2; exit 183; }
printf '%s\n' "https://+:$2/ user=$1 sslcert=0.0.0.0:$2" >> "$file"
echo "URL reservation successfully added: https://+:$2/ for $1"
