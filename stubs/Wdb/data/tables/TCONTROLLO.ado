<!-- Wdb stand-in data: the table of checks (TCONTROLLO). -->
<table>
  <row ID="1" DESCR="Livello olio motore" />
  <row ID="2" DESCR="Usura pastiglie freno" />
</table>
