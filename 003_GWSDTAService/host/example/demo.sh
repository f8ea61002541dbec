#!/usr/bin/env bash
# The example of 003_GWSDTAService: loads partner.sql (try data) into the DTA database, then
# calls the service with curl as partner P1 would and prints each answer: version, catalogue,
# contractor, an order of two tickets and a service item, its cancellation (twice), a permission
# blocked and unblocked, consumption and online status, and a call with a wrong password.
# Needs the service started (host/start.sh); PGPORT and GWS_PORT as for it.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
url=http://127.0.0.1:${GWS_PORT:-8445}/GWS.asmx
psql -q -h 127.0.0.1 -p "${PGPORT:-5432}" -U postgres -d gdta -f "$here/partner.sql"
# RES's access-control back-end: its folder under web.config's ACStorePath (empty: the temp folder's).
mkdir -p "${TMPDIR:-/tmp}/GWSDTAService/AccessControl/RES"

# call <Operation> <password> [<body>]: one SOAP call with the partner's header.
call() {
  curl -s -H 'Content-Type: text/xml; charset=utf-8' -H "SOAPAction: \"urn:GWSDTAService/$1\"" --data-binary @- "$url" <<EOF
<?xml version="1.0" encoding="utf-8"?>
<soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/" xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns:g="urn:GWSDTAService">
  <soap:Header><g:AuthenticationHeader><g:ClientId>client1</g:ClientId><g:ContractorId>RES</g:ContractorId><g:UserName>shop</g:UserName><g:Password>$2</g:Password></g:AuthenticationHeader></soap:Header>
  <soap:Body>${3:-<g:$1/>}</soap:Body>
</soap:Envelope>
EOF
}
show() { echo "== $1"; sed 's/.*<soap:Body>//; s#</soap:Body>.*##'; echo; }
value() { sed -n "s#.*<$1>\([^<]*\)</$1>.*#\1#p" | head -n 1; }

run=$(date +%s)
ticket() { echo "<g:TicketItem><g:Id>TI-$run-$1</g:Id><g:Identifications><g:Identification xsi:type=\"g:BarcodeIdentification\"><g:Identificator>BC-$run-$1</g:Identificator></g:Identification></g:Identifications></g:TicketItem>"; }
price() { echo "<g:UnitPrice><g:Amount>$1</g:Amount><g:CurrencyCode>EUR</g:CurrencyCode></g:UnitPrice>"; }

call GetVersion secret | show GetVersion
call GetProductCatalog secret | show GetProductCatalog
call GetContractorData secret | show GetContractorData
booked=$(call BookOrders secret "<g:BookOrders><g:OrderInformations><g:OrderInformation><g:Order><g:Id>ORD-$run</g:Id><g:Date>$(date +%FT%T)</g:Date><g:OrderItems>
  <g:OrderItem xsi:type=\"g:TicketOrderItem\"><g:Id>TOI-$run</g:Id><g:ProductId>DAY</g:ProductId><g:ConsumerCategoryId>ADULT</g:ConsumerCategoryId><g:PriceCategoryId>STD</g:PriceCategoryId>
    <g:Quantity>2</g:Quantity>$(price 50)<g:TicketItems>$(ticket 1)$(ticket 2)</g:TicketItems></g:OrderItem>
  <g:OrderItem><g:Id>OI-$run</g:Id><g:ProductId>INSURANCE</g:ProductId><g:Quantity>1</g:Quantity>$(price 5)</g:OrderItem>
</g:OrderItems></g:Order></g:OrderInformation></g:OrderInformations></g:BookOrders>")
echo "$booked" | show BookOrders
psql -h 127.0.0.1 -p "${PGPORT:-5432}" -U postgres -d gdta -c "SELECT Id, OrderItemId, ReservationNumber, ACReservationNumber, PermissionSerialNumber FROM DTATicketItem WHERE OrderId = 'ORD-$run'" \
  -c "SELECT LogDate, State FROM AuditLog WHERE State LIKE 'Transaction%ORD-$run%'"

ticket1=$(echo "$booked" | sed 's#<TicketItemConfirmation>#\n#g' | grep "TI-$run-1" | value ReservationNumber)
service=$(echo "$booked" | sed 's#.*<OrderItemID>OI-##' | value ReservationNumber)
cancel="<g:CancelItems><g:ItemIdentifiers><g:ItemIdentifier><g:OrderItemID>OI-$run</g:OrderItemID><g:ReservationNumber>$service</g:ReservationNumber><g:Quantity>1</g:Quantity></g:ItemIdentifier></g:ItemIdentifiers></g:CancelItems>"
call CancelItems secret "$cancel" | show "CancelItems OI-$run"
call CancelItems secret "$cancel" | show "CancelItems OI-$run again"

serial=$(call GetPermissions secret "<g:GetPermissions><g:Identification xsi:type=\"g:BarcodeIdentification\"><g:Identificator>BC-$run-1</g:Identificator></g:Identification><g:StartDate>$(date +%F)T00:00:00</g:StartDate><g:StartDateSpecified>false</g:StartDateSpecified><g:EndDate>$(date +%F)T00:00:00</g:EndDate><g:EndDateSpecified>false</g:EndDateSpecified><g:OnlyValidOnes>false</g:OnlyValidOnes></g:GetPermissions>" | value PermissionSerialNumber)
call BlockPermissions secret "<g:BlockPermissions><g:BlockPermissionCallItems><g:BlockPermissionCallItem><g:PermissionSerialNumber>$serial</g:PermissionSerialNumber></g:BlockPermissionCallItem></g:BlockPermissionCallItems></g:BlockPermissions>" | show "BlockPermissions $serial"
call GetPermission secret "<g:GetPermission><g:PermissionSerialNumber>$serial</g:PermissionSerialNumber></g:GetPermission>" | show GetPermission
call UnblockPermissions secret "<g:UnblockPermissions><g:PermissionSerialNumbers><g:string>$serial</g:string></g:PermissionSerialNumbers></g:UnblockPermissions>" | show "UnblockPermissions $serial"
call GetPermission secret "<g:GetPermission><g:PermissionSerialNumber>$serial</g:PermissionSerialNumber></g:GetPermission>" | show GetPermission
call CheckOrderConsumptionStatus secret "<g:CheckOrderConsumptionStatus><g:ConsumptionIdentifierList><g:ConsumptionIdentifier><g:TicketItemId>TI-$run-1</g:TicketItemId><g:ReservationId>$ticket1</g:ReservationId></g:ConsumptionIdentifier></g:ConsumptionIdentifierList></g:CheckOrderConsumptionStatus>" | show CheckOrderConsumptionStatus
call CheckOnlineStatus secret | show CheckOnlineStatus
call GetVersion wrong | show "GetVersion with a wrong password"
