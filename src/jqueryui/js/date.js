// Date helpers for the print preview's period bar (dates as dd/mm/yyyy).

// Reads d/m/yyyy or dd/mm/yyyy. Returns a Date, or null when the text is not a real date.
function parseDMY(text) {
    var match = /^\s*(\d{1,2})\/(\d{1,2})\/(\d{4})\s*$/.exec(text || '');
    if (!match) {
        return null;
    }
    var day = parseInt(match[1], 10);
    var month = parseInt(match[2], 10) - 1;
    var year = parseInt(match[3], 10);
    var date = new Date(2000, 0, 1);
    // setFullYear keeps years below 100 as they are (the Date constructor would add 1900).
    date.setFullYear(year, month, day);
    if (date.getFullYear() != year || date.getMonth() != month || date.getDate() != day) {
        return null;
    }
    return date;
}

// Writes a Date as dd/MM/yyyy, the format the server reads from hidFdte and hidTdte.
function formatDMY(date) {
    var day = ('0' + date.getDate()).slice(-2);
    var month = ('0' + (date.getMonth() + 1)).slice(-2);
    var year = ('000' + date.getFullYear()).slice(-4);
    return day + '/' + month + '/' + year;
}
