<!-- Wdb stand-in data: service data of car 1002; TAGLIANDO2: parts by article and service. -->
<tables>
  <table Table="TAGLIANDO2">
    <row enabled="True" rife_id_art="201" rife_id_tagliando="1" Ordine="1" OrdTag="2" RifIDVerifica="1" RifIDControllo="1" RifIDTagliando="1" RifIDDoc="6001" TGGNumber="1" DOCNumber="1" RifIDMach="2" WDBNumber="1002" />
    <row enabled="True" rife_id_art="201" rife_id_tagliando="2" Ordine="2" OrdTag="1" RifIDVerifica="1" RifIDControllo="1" RifIDTagliando="2" RifIDDoc="6001" TGGNumber="2" DOCNumber="1" RifIDMach="2" WDBNumber="1002" />
    <row enabled="True" rife_id_art="202" rife_id_tagliando="1" Ordine="3" OrdTag="1" RifIDVerifica="1" RifIDControllo="1" RifIDTagliando="1" RifIDDoc="6001" TGGNumber="1" DOCNumber="1" RifIDMach="2" WDBNumber="1002" />
    <row enabled="False" rife_id_art="203" rife_id_tagliando="3" Ordine="4" OrdTag="1" RifIDVerifica="2" RifIDControllo="2" RifIDTagliando="3" RifIDDoc="6001" TGGNumber="3" DOCNumber="1" RifIDMach="2" WDBNumber="1002" />
  </table>
</tables>
