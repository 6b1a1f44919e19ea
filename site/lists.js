// The member lists of the mail-group and mailing forms.

// The options chosen in the second list are added to the first.
function add(to, from) {
	for (var i = 0; i < from.options.length; i++)
		if (from.options[i].selected) to.options[to.options.length] = new Option(from.options[i].text, from.options[i].value);
}

// The chosen options leave the list.
function del(list) {
	for (var i = list.options.length - 1; i >= 0; i--)
		if (list.options[i].selected) list.remove(i);
}

// Every option of the list is selected, so that the form posts them.
function Select(list) {
	for (var i = 0; i < list.options.length; i++) list.options[i].selected = true;
}
