<!-- Wdb stand-in data: documents of car 1002. -->
<table>
  <row doc_id="6001" descr="Piano di manutenzione" />
</table>
