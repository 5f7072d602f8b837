<!-- Wdb stand-in data: documents of car 1001. -->
<table>
  <row doc_id="5001" descr="Piano di manutenzione" />
  <row doc_id="5002" descr="Schema cinghia distribuzione" />
</table>
