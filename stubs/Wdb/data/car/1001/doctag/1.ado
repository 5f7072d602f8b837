<!-- Wdb stand-in data: parts (TAGLIANDO2) of service 1 of car 1001. -->
<tables>
  <table Table="TAGLIANDO2">
    <row enabled="True" rife_id_art="101" rife_id_tagliando="1" />
  </table>
</tables>
