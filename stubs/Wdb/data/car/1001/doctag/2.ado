<!-- Wdb stand-in data: parts (TAGLIANDO2) of service 2 of car 1001. -->
<tables>
  <table Table="TAGLIANDO2">
    <row enabled="False" rife_id_art="103" rife_id_tagliando="2" />
  </table>
</tables>
