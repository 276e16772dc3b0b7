// Shared browser helpers of the front desk pages.

// Shows a message from the server to the user; kind is Warning, Info or Error.
function ShowError(kind, message) {
    alert(kind + ': ' + message);
}

// For onkeypress="return numOnly(event)": lets digits and control keys through, refuses other keys.
function numOnly(e) {
    var code = e.which || e.keyCode;
    return code < 32 || (code >= 48 && code <= 57);
}
