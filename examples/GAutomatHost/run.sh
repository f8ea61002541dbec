#!/usr/bin/env bash
# The example of 001_GAutomat: a kiosk on cash desk K1 of company SKI, run three times on its
# try data (setup.sh: kiosk.sql, then cards.sql/crm.sql, then dta.sql) in a scratch
# install folder made from install/ ($KIOSK_DIR, default $TMPDIR/gautomat-kiosk):
#   sale   a customer buys two products paid cash; the shift's operations are then listed
#   cards  key card reload, extension and pay-later, a privilege card sale, a web shop order
#   dta    (the contractor's access control) a DTA reservation and a sale at the contractor's price
#   setup  a new DTA kiosk set up from the contractor's catalogue (catalogue.xml), then a sale of it
#   channel  the sale channel read back once the kiosk's company holds the DTA control option
# Printed tickets: PRINT/PRINTED; key cards, the access control's permissions and the
# contractor's orders: Devices; fiscal journal: fiscal-journal.txt; traces: Trace.
# Needs PostgreSQL up (db/up.sh) and the build (dotnet build All.sln); PGPORT as for them.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
root=$(cd "$here/../.." && pwd)
work=${KIOSK_DIR:-${TMPDIR:-/tmp}/gautomat-kiosk}
exe=$(ls "$here"/bin/*/GAutomatHost.exe | head -n 1)
export MONO_IOMAP=all ODBCINI="$root/db/odbc.ini" GPATH="$work"
psql=(psql -X -q -h 127.0.0.1 -p "${PGPORT:-5432}" -U postgres)

bash "$here/setup.sh" "$work"
echo "== sale"; mono "$exe" K1 sale
echo "== printed tickets ($work/PRINT/PRINTED)"; head -n 20 "$work"/PRINT/PRINTED/*
shift=$("${psql[@]}" -d gsale -tAc "SELECT nspname FROM pg_namespace WHERE nspname LIKE to_char(now(), 'YYYYMMDD') || '/SKI-AUT-KIOSK-K1-%' ORDER BY length(nspname) DESC, nspname DESC LIMIT 1")
echo "== the shift $shift in the sale database"
"${psql[@]}" -d gsale -c "SELECT InternalRef, OperationType, TransactionCode, TicketCode, Quantity, TicketPrice, Amount, PaymentTypeCode FROM \"$shift\".SOperation ORDER BY InternalRef"
echo "== fiscal journal"; cat "$work/fiscal-journal.txt"

bash "$here/setup.sh" "$work" cards
echo "== cards"; mono "$exe" K1 cards
echo "== key card on the antenna"; cat "$work/Devices/COM1.card"

bash "$here/setup.sh" "$work" dta
echo "== dta"; mono "$exe" K1 dta
echo "== contractor's orders"; cat "$work/Devices/catalogue.xml.sales.xml"

bash "$here/setup.sh" "$work" setup
echo; echo "== setup"; mono "$exe" - setup "$work/Devices/catalogue.xml"
echo "== sale of the imported catalogue"; mono "$exe" 00001 sale
# The kiosk's company given the DTA control option (a right of the company): its sale channel.
"${psql[@]}" -d gdata -c "INSERT INTO CompanyOption (CompanyCode, Code) VALUES ('00001', 'SDTAControl')"
echo "== sale channel"; mono "$exe" - channel
