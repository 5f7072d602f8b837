<!-- Wdb stand-in data: services of each step (rife_id_tagliando) of car 1002. -->
<table>
  <row rife_id_tagliando="1" rife_id_art="201" tagliando="Sostituzione olio motore" ord_tag="2" />
  <row rife_id_tagliando="1" rife_id_art="202" tagliando="Sostituzione filtro olio" ord_tag="1" />
  <row rife_id_tagliando="2" rife_id_art="201" tagliando="Sostituzione olio motore" ord_tag="1" />
  <row rife_id_tagliando="3" rife_id_art="203" tagliando="Sostituzione filtro aria" ord_tag="1" />
</table>
