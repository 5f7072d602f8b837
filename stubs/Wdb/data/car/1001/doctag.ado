<!-- Wdb stand-in data: services of each step (rife_id_tagliando) of car 1001. -->
<table>
  <row rife_id_tagliando="1" rife_id_art="101" tagliando="Sostituzione olio motore" ord_tag="2" />
  <row rife_id_tagliando="1" rife_id_art="102" tagliando="Sostituzione filtro olio" ord_tag="1" />
  <row rife_id_tagliando="2" rife_id_art="103" tagliando="Sostituzione pastiglie freno" ord_tag="1" />
</table>
