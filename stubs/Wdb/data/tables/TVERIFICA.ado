<!-- Wdb stand-in data: the table of verifications (TVERIFICA). -->
<table>
  <row ID="1" DESCR="Perdite olio" />
  <row ID="2" DESCR="Spessore dischi freno" />
</table>
