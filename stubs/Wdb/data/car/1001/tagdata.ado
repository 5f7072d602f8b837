<!-- Wdb stand-in data: service data of car 1001; TAGLIANDO2: parts by article and service. -->
<tables>
  <table Table="TAGLIANDO2">
    <row enabled="True" rife_id_art="101" rife_id_tagliando="1" Ordine="1" OrdTag="2" RifIDVerifica="1" RifIDControllo="1" RifIDTagliando="1" RifIDDoc="5001" TGGNumber="1" DOCNumber="1" RifIDMach="1" WDBNumber="1001" />
    <row enabled="False" rife_id_art="103" rife_id_tagliando="2" Ordine="2" OrdTag="1" RifIDVerifica="2" RifIDControllo="2" RifIDTagliando="2" RifIDDoc="5001" TGGNumber="2" DOCNumber="1" RifIDMach="1" WDBNumber="1001" />
  </table>
</tables>
