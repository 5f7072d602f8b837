<!-- Wdb stand-in data: series of car 1001, as a checkTagliandi query names it (car/{0}/series.ado). -->
<table>
  <row><DESC>TAGLIANDI</DESC><SERIE>1,2</SERIE></row>
  <row><DESC>30.000 km</DESC><SERIE>TAGLIANDI</SERIE></row>
  <row><DESC>60.000 km</DESC><SERIE>TAGLIANDI</SERIE></row>
  <row><DESC>Cinghia distribuzione</DESC><SERIE>CINGHIE</SERIE></row>
</table>
