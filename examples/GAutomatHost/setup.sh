#!/usr/bin/env bash
# Try data of the example kiosk (001_GAutomat), shared by run.sh and the tests: loads kiosk.sql
# into the main database, clears the kiosk's counters and any shift an earlier run left open,
# and makes the scratch install folder $1 from install/ with the kiosk's settings and devices.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
root=$(cd "$here/../.." && pwd)
work=$1
psql=(psql -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "${PGPORT:-5432}" -U postgres)
"${psql[@]}" -d gdata -f "$here/kiosk.sql" >/dev/null
# A fresh kiosk: no ticket counter, no shift control, no shift left open by an earlier run.
"${psql[@]}" -d guisale -c "DELETE FROM SCashDesk WHERE CompanyCode = 'SKI'; DELETE FROM SCashStateControl WHERE CompanyCode = 'SKI'"
"${psql[@]}" -d gsale -c 'DROP SCHEMA IF EXISTS "SKI-AUT-KIOSK-K1" CASCADE' 2>/dev/null

rm -rf "$work" && mkdir -p "$work" && cp -r "$root/install/." "$work/"
season=$(sed -n 's/^Code=//p' "$work/ini/GBasic.ini" | tr -d '\r')
mkdir -p "$work/LocalIni/$season" "$work/Devices" "$work/Message"
sed -i "s/^CompanyCode=.*/CompanyCode=SKI/" "$work/LocalIni/GAutomat.ini"
# The kiosk's devices: a ticket printer/encoder (paper stack and key card stack), the key
# detector of its external antenna on COM1, and a fiscal printer keeping its journal.
cat > "$work/LocalIni/$season/GDevice.ini" <<INI
[Printers]
Count=2
[Printer1]
Name=Kiosk printer
Type=26
[Printer2]
Name=Antenna
Type=17
Param=COM1,19200,N,8,1
[Readers]
Count=1
[Reader1]
Printer=2
[Supports]
Count=3
[Support1]
Type=1
CompanyCode=SKI
Code=PAPER
Printer=1
Source=1
[Support2]
Type=1
CompanyCode=SKI
Code=KEYCARD
Printer=1
Source=9
[Support3]
Type=2
CompanyCode=SKI
Code=KEYCARD
Printer=2
Source=8
[ViewSupports]
Count=1
[ViewSupport1]
CompanyCode=SKI
Code=KEYCARD
Reader=1
Source=8
[FiscalDevice]
Journal=$work/fiscal-journal.txt
INI
# With "cards": the card sales' products and cash desk settings (cards.sql), the access control
# (its server's permission store in Devices), and a key card on the antenna's key detector
# (Devices/COM1.card) holding a key card day pass valid today.
if [ "${2:-}" = cards ]; then
  "${psql[@]}" -d gdata -f "$here/cards.sql" >/dev/null
  "${psql[@]}" -d ggclient -f "$here/crm.sql" >/dev/null
  cat > "$work/ini/GSDControl.ini" <<INI
[AccessControl]
Type=accessControlSDSimulator
Server=$work/Devices/permissions.xml
INI
  cat > "$work/ini/GGCardSystem.ini" <<INI
[SKI]
eMagStripCard=$work/Devices/MAGSTRIPE.card
eKeyCard=$work/Devices/PRIVILEGE.card
INI
  echo "SKI;C100" > "$work/Devices/PRIVILEGE.card"
  cat > "$work/Devices/COM1.card" <<CARD
SerialNumber=0A1B2C3D
ChipId=7
Layer=1;UP000001
CARD
  cat > "$work/Devices/permissions.xml" <<XML
<?xml version="1.0"?>
<ServerStore>
  <LastNumber>1</LastNumber>
  <Permissions>
    <ServerPermission>
      <Id>UP000001</Id><SerialNumber>PS000001</SerialNumber><DataCarrierId>01-0A1B2C3D</DataCarrierId>
      <CompanyCode>SKI</CompanyCode><TicketCode>KDAY</TicketCode><TicketUsage>1</TicketUsage><Label>Key card day pass</Label>
      <PriceGroupCode>STD</PriceGroupCode><PriceGroupCompanyCode>SKI</PriceGroupCompanyCode>
      <ValidFrom>$(date +%F)T00:00:00</ValidFrom><ValidTo>$(date +%F)T23:59:59</ValidTo><Units>1</Units><Credit>-2</Credit>
    </ServerPermission>
  </Permissions>
</ServerStore>
XML
fi
# With "dta": the contractor's access control (DTA): the catalogue CAT1 as imported (dta.sql,
# and its record in the DTA database), the contractor's services at the catalogue file
# Devices/catalogue.xml (the inventory and sales stand-ins) with its store of orders holding
# the reservation DTA-1 (two resort day passes) and the card payment type.
if [ "${2:-}" = dta ]; then
  "${psql[@]}" -d gdata -f "$here/dta.sql" >/dev/null
  "${psql[@]}" -d gacdta -c "DELETE FROM DTAConfig; DELETE FROM ContractorCatalogue WHERE CompanyCode = 'SKI'" \
    -c "INSERT INTO DTAConfig (ShortName, BaseServiceURL, PointOfSaleName, IsProPOS) VALUES ('RES', '$work/Devices/catalogue.xml', 'Kiosk 1', true)" \
    -c "INSERT INTO ContractorCatalogue (CompanyCode, ContractorId, CatalogId, Name, SaleEnabled, CatalogVersion) VALUES ('SKI', 'RES', 'CAT1', 'Resort', true, '1')"
  printf '[AccessControl]\nType=AccessControlDTA\n' > "$work/ini/GSDControl.ini"
  cat > "$work/Devices/catalogue.xml" <<XML
<Inventory>
  <Catalogs><Catalog><Id>CAT1</Id><Version>1</Version><Products><Product><Id>P-DAY</Id>
    <PriceMaps><PriceMap><ConsumerCategoryId>C-ADULT</ConsumerCategoryId><PriceListId><Id>PL1</Id></PriceListId></PriceMap></PriceMaps>
  </Product></Products></Catalog></Catalogs>
  <PriceLists><PriceList><Id>PL1</Id><PriceListItems><PriceListItem><UnitPrice><Amount>42</Amount><CurrencyCode>EUR</CurrencyCode></UnitPrice></PriceListItem></PriceListItems></PriceList></PriceLists>
</Inventory>
XML
  cat > "$work/Devices/catalogue.xml.sales.xml" <<XML
<Sales>
  <PaymentTypes><PaymentType><Id>EP</Id><ShortName>Card</ShortName><Electronic>true</Electronic></PaymentType></PaymentTypes>
  <Notifications><Notification><Id>N1</Id><Name>Wind</Name><Severity>Warning</Severity><ValidFrom>$(date +%F)T00:00:00</ValidFrom>
    <ValidTo>$(date +%F)T23:59:59</ValidTo><Description><LocalizedText><LanguageCode>en-GB</LanguageCode><Text>Upper lifts closed (wind)</Text></LocalizedText></Description></Notification></Notifications>
  <Orders><Order State="Reserved"><OrderId>RES-1</OrderId><ConfirmationNumber>DTA-1</ConfirmationNumber><Content>
    <Order xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance"><Date>$(date +%F)T08:00:00</Date><OrderItems>
      <OrderItem xsi:type="TicketOrderItem"><ProductId>P-DAY</ProductId><ConsumerCategoryId>C-ADULT</ConsumerCategoryId>
        <PriceCategoryId>PC-STD</PriceCategoryId><Quantity>2</Quantity>
        <UnitPrice><AmountGross>42</AmountGross><AmountNet>35</AmountNet><CurrencyCode>EUR</CurrencyCode><NetPrice>false</NetPrice></UnitPrice>
        <TicketItems><TicketItem><PermissionId>DP-1</PermissionId></TicketItem><TicketItem><PermissionId>DP-2</PermissionId></TicketItem></TicketItems>
        <ValidFrom>$(date +%F)T00:00:00</ValidFrom></OrderItem>
    </OrderItems></Order>
  </Content></Order></Orders>
</Sales>
XML
fi
# With "setup": a new kiosk of the contractor's access control (DTA) to be set up by the set-up
# command (KioskSetup.vb): its catalogue file Devices/catalogue.xml (catalogue.xml), served by the
# inventory and sales stand-ins.
if [ "${2:-}" = setup ]; then
  printf '[AccessControl]\nType=AccessControlDTA\n' > "$work/ini/GSDControl.ini"
  cp "$here/catalogue.xml" "$work/Devices/catalogue.xml"
fi
