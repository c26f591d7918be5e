// Stand-in for the records application's menu script (../Scripts/MainMenu.js), which lays out the
// header, the list bar and the content area around a page. The page's ready handler measures
// #divcontent, #divHeader and #DretList; this adds them, empty, before that handler runs.
// The start command copies it into src/Web/Scripts.
$(document).ready(function () {
    $('body').prepend('<div id="divHeader"></div><div id="DretList"></div><div id="divcontent"></div>');
});
