<!-- Wdb stand-in data: series of car 1002, as a checkTagliandi query names it (car/{0}/series.ado). -->
<table>
  <row><DESC>TAGLIANDI</DESC><SERIE>1,2,3</SERIE></row>
  <row><DESC>20.000 km</DESC><SERIE>TAGLIANDI</SERIE></row>
</table>
