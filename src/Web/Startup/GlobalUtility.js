// The records application's current search word, which the page's status entry reads; empty here.
var sCurWord = '';
