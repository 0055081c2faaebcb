#!/bin/sh
# Stands in for removing the Windows URL reservation and certificate binding of http.sys (netsh http
# delete urlacl / delete sslcert). Arguments: <user> <port>; the reservations are lines in the file
# named by URLACL_FILE (default <temp>/urlacl.txt).
[ -n "$2" ] || { echo "usage: $0 user port" >&2; exit 1; }
file="${URLACL_FILE:-${TMPDIR:-/tmp}/urlacl.txt}"
grep -q "^https://+:$2/ " "$file" 2>/dev/null || { echo "URL reservation delete failed, Error: 2 (https://+:$2/ not reserved)" >&2; exit 2; }
grep -v "^https://+:$2/ " "$file" > "$file.new"; mv "$file.new" "$file"
echo "URL reservation successfully deleted: https://+:$2/"
