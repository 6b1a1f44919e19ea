// Stand-in for Internet Explorer's DHTML Editing control (the <object> with clsid
// 2D360201-FFF5-11D1-8D03-00A0C959BC0A, PageTextComp1/PageTextComp2 of the news, mailing and ticket
// forms), which no other browser has. Served to the pages as dhtmled.js. Each such object gets an
// editable frame and the members the pages call: DOM (the frame's document, whose body holds the
// text), execCommand (with one of the CMD_ commands below) and focus.
var CMD_UNDO = 'undo', CMD_REDO = 'redo', CMD_CUT = 'cut', CMD_COPY = 'copy', CMD_PASTE = 'paste',
	CMD_BOLD = 'bold', CMD_ITALIC = 'italic', CMD_UNDERLINE = 'underline',
	CMD_JUSTIFYLEFT = 'justifyLeft', CMD_JUSTIFYCENTER = 'justifyCenter', CMD_JUSTIFYRIGHT = 'justifyRight',
	CMD_UNORDERLIST = 'insertUnorderedList', CMD_ORDERLIST = 'insertOrderedList', CMD_OUTDENT = 'outdent', CMD_INDENT = 'indent',
	CMD_FONT = 'fontName', CMD_IMAGE = 'insertImage', OLECMDEXECOPT_PROMPTUSER = 1;

document.addEventListener('DOMContentLoaded', function () {
	document.querySelectorAll('object[classid="clsid:2D360201-FFF5-11D1-8D03-00A0C959BC0A" i]').forEach(function (control) {
		var frame = document.createElement('iframe');
		frame.style.width = '100%';
		frame.style.height = (control.getAttribute('height') || 150) + 'px';
		control.appendChild(frame);
		frame.contentDocument.designMode = 'on';
		control.DOM = frame.contentDocument;
		control.focus = function () { frame.contentWindow.focus(); };
		control.execCommand = function (command, option, value) {
			// The font and the picture are asked for, as the control's own dialogs did.
			if (command == CMD_FONT || command == CMD_IMAGE) value = prompt(command, value || '');
			control.DOM.execCommand(command, false, value);
		};
	});
});

// The editor buttons that the pages call and do not define themselves: justify, and the
// mailing form's switch between the text and its HTML.
function align_justify(Comp) {
	Comp.DOM.execCommand('justifyFull', false, null);
}

function ChangeMode(Comp) {
	if (Comp.Mode == 'html') {
		Comp.DOM.body.innerHTML = Comp.DOM.body.innerText;
		Comp.Mode = 'text';
	} else {
		Comp.DOM.body.innerText = Comp.DOM.body.innerHTML;
		Comp.Mode = 'html';
	}
}
