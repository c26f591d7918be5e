// ShowError(title, message): shows a warning of the server's at the top of the page.
function ShowError(title, message) {
    var box = document.getElementById('divShowError');
    if (!box) {
        box = document.createElement('div');
        box.id = 'divShowError';
        box.style.cssText = 'position: fixed; top: 10px; left: 30%; padding: 8px 16px; background: #fff3cd; border: 1px solid #c09853; z-index: 1000;';
        box.onclick = function () { box.style.display = 'none'; };
        document.body.appendChild(box);
    }
    box.textContent = title + ': ' + message;
    box.style.display = 'block';
}
