// Shows a message in the page's divErrorMessage. It is kept for the next page load as well, for a message
// that a reload follows at once (as after a Save), and hidden after a few seconds.
function ShowError(title, text) {
    sessionStorage.setItem('ShowError', title + ': ' + text);
    showStoredError();
}

function showStoredError() {
    var text = sessionStorage.getItem('ShowError');
    var div = document.getElementById('divErrorMessage');
    if (!text || !div) return;
    div.textContent = text;
    div.style.display = 'block';
    setTimeout(function () {
        sessionStorage.removeItem('ShowError');
        div.style.display = 'none';
    }, 5000);
}

window.addEventListener('load', showStoredError);
