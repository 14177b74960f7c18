// Client script of the application's pages. justDoIt turns on the accessibility aids below; each time the application
// is opened the designer sets it to what the application's features allow, and each aid is guarded by it.
var justDoIt = false;

function ApplicationAccessibilityAids() {
    var i, list;
    list = document.getElementsByTagName("img");
    for (i = 0; i < list.length; i++) {
        // An image with no text alternative gets an empty one, so that screen readers pass over it.
        if ((justDoIt == true) && !list[i].hasAttribute("alt")) list[i].setAttribute("alt", "");
    }
    list = document.getElementsByTagName("input");
    for (i = 0; i < list.length; i++) {
        // An image button is read by its title or value.
        if ((justDoIt == true) && list[i].type == "image" && !list[i].hasAttribute("alt")) list[i].setAttribute("alt", list[i].title || list[i].value || "");
        // A field with no label of its own is read by its name.
        if ((justDoIt == true) && list[i].type != "hidden" && !list[i].title && !list[i].labels.length) list[i].title = list[i].name;
    }
    list = document.getElementsByTagName("a");
    for (i = 0; i < list.length; i++) {
        // A link that opens another window says so.
        if ((justDoIt == true) && list[i].target == "_blank" && list[i].title.indexOf("(new window)") < 0) list[i].title = (list[i].title + " (new window)").trim();
    }
    list = document.getElementsByTagName("th");
    for (i = 0; i < list.length; i++) {
        // A column heading names the cells below it.
        if ((justDoIt == true) && !list[i].hasAttribute("scope")) list[i].setAttribute("scope", "col");
    }
    list = document.getElementsByTagName("iframe");
    for (i = 0; i < list.length; i++) {
        // A frame is read by its name.
        if ((justDoIt == true) && !list[i].title) list[i].title = list[i].name || list[i].src;
    }
    // The page states its language.
    if ((justDoIt == true) && !document.documentElement.lang) document.documentElement.lang = navigator.language;
    // The first heading can be reached from the keyboard.
    list = document.getElementsByTagName("h1");
    if ((justDoIt == true) && list.length > 0 && !list[0].hasAttribute("tabindex")) list[0].setAttribute("tabindex", "-1");
}

if (window.addEventListener) window.addEventListener("load", ApplicationAccessibilityAids);
