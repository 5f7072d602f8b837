<!-- Wdb stand-in data: mechanical data of car 1001: oil labels (id 100) and values (id 101) by form_id. -->
<tables>
  <table>
    <row id="100" form_id="1" testo="Specifica costruttore" campo_chiave="SPECIFICA" ordine="1" />
    <row id="101" form_id="1" testo="9.55535-S2" />
    <row id="100" form_id="2" testo="Viscosità" campo_chiave="VISCOSITA" ordine="2" />
    <row id="101" form_id="2" testo="5W-40" />
    <row id="100" form_id="3" testo="Alternativo" campo_chiave="ACEA" ordine="3" />
    <row id="101" form_id="3" testo="C3" />
    <row id="100" form_id="4" testo="Quantità olio" campo_chiave="LITRI" ordine="4" />
    <row id="101" form_id="4" testo="4,2" />
    <row id="100" form_id="5" testo="Intervallo cambio olio" campo_chiave="ALTRO" ordine="5" />
    <row id="101" form_id="5" testo="15000 km" />
  </table>
</tables>
