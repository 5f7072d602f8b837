<!-- Wdb stand-in data: mechanical data of car 1002: oil labels (id 100) and values (id 101) by form_id. -->
<tables>
  <table>
    <row id="100" form_id="6" testo="Quantità olio" campo_chiave="LITRI" ordine="5" />
    <row id="101" form_id="6" testo="4,0-5,0" />
    <row id="100" form_id="7" testo="Specifica costruttore" campo_chiave="SPECIFICA" ordine="1" />
    <row id="101" form_id="7" testo="VW 504 00" />
    <row id="100" form_id="8" testo="Viscosità (4,5)" campo_chiave="VISCOSITA" ordine="2" />
    <row id="101" form_id="8" testo="5W-30" />
    <row id="100" form_id="9" testo="Alternativo (4,5)" campo_chiave="ACEA" ordine="3" />
    <row id="101" form_id="9" testo="C3" />
    <row id="100" form_id="10" testo="Alternativo (3,8)" campo_chiave="ACEA" ordine="4" />
    <row id="101" form_id="10" testo="C2" />
    <row id="100" form_id="11" testo="Note" campo_chiave="ALTRO" ordine="6" />
    <row id="101" form_id="11" testo="Solo olio sintetico" />
  </table>
</tables>
