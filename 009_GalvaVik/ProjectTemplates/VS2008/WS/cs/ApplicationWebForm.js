// The application's page script (plain placeholder). The designer copies it into a new application and,
// when it opens the application, sets justDoIt from the edition's Section 508 feature; each of the eight
// steps below runs only while it is true.
var justDoIt = false;

function applicationStep(step) {
    if (step == 1 && (justDoIt == true)) { return true; }
    if (step == 2 && (justDoIt == true)) { return true; }
    if (step == 3 && (justDoIt == true)) { return true; }
    if (step == 4 && (justDoIt == true)) { return true; }
    if (step == 5 && (justDoIt == true)) { return true; }
    if (step == 6 && (justDoIt == true)) { return true; }
    if (step == 7 && (justDoIt == true)) { return true; }
    if (step == 8 && (justDoIt == true)) { return true; }
    return false;
}

// Enter key button ID: a panel that names one calls this on each key press in it (return !Fev_HandleFormSubmitKeyPress(name, event)).
// Enter presses the button of that name and gives true, so the key press is cancelled; any other key gives false and goes on.
function Fev_HandleFormSubmitKeyPress(buttonId, event) {
    var button = document.getElementsByName(buttonId)[0];
    if ((event.keyCode || event.which) != 13 || !button) { return false; }
    button.click();
    return true;
}
