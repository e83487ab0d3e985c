// Client script of the report screens: the functions their code-behind writes into the page.

// Toolbar: a button for each toolbar action the screen's access rights (HdnStrTag) allow; a button
// puts its action into ToolTxt and posts it through btnToolHidden.
var objTB = {
    Build: function (strScrType) {
        var objBar = document.getElementById('divToolBar');
        var strRights = document.getElementById('HdnStrTag').value;
        var arrBtns = [['L', 'Clear'], ['P', 'Print'], ['E', 'Execute']];
        objBar.innerHTML = '';
        for (var i = 0; i < arrBtns.length; i++) {
            if (strRights.indexOf(arrBtns[i][0]) < 0) continue;
            var objBtn = document.createElement('input');
            objBtn.type = 'button';
            objBtn.id = 'TB' + arrBtns[i][0];
            objBtn.value = arrBtns[i][1];
            objBtn.setAttribute('data-action', arrBtns[i][0]);
            objBtn.onclick = function () {
                document.getElementById('ToolTxt').value = this.getAttribute('data-action');
                fnOnProcessStart();
                document.getElementById('btnToolHidden').click();
            };
            objBar.appendChild(objBtn);
            objBar.appendChild(document.createTextNode(' '));
        }
    },
    // Marks the button of the action in ToolTxt as the current one.
    fnChangeTBBtn: function (strScrType) {
        var strAction = document.getElementById('ToolTxt').value;
        var objBtns = document.getElementById('divToolBar').getElementsByTagName('input');
        for (var i = 0; i < objBtns.length; i++) {
            objBtns[i].style.fontWeight = objBtns[i].getAttribute('data-action') == strAction ? 'bold' : 'normal';
        }
    }
};

// Shows the messages of an ERRMSG and posts the answer ("Y" for yes) through btnHdnErrMsg.
function FnDispMsg(strXml, strArg2, strArg3, strBtnType, strTitle, blnModal, strDefFocus, strDefEvent) {
    var objMsgs = new DOMParser().parseFromString(strXml, 'text/xml').getElementsByTagName('MSGVALUE');
    var strText = '';
    for (var i = 0; i < objMsgs.length; i++) strText += objMsgs[i].textContent + '\n';
    var strAnswer = '';
    if (strBtnType == 'yesno') {
        strAnswer = confirm(strText) ? 'Y' : 'N';
    } else {
        alert(strText);
    }
    document.getElementById('HdnErrMsgvalue').value = strAnswer;
    document.getElementById('btnHdnErrMsg').click();
}

// After a process message that follows a toolbar action: the toolbar as it was.
function FnAfterTBaction(strScrType) {
    objTB.Build(strScrType);
    objTB.fnChangeTBBtn(strScrType);
}

function FnLinkUp(strUrl) {
    window.location.href = strUrl;
}

function FnSessionEnded() {
    FnLinkUp('/UI_login.aspx');
}

function fnOnProcessStart() {
    document.getElementById('sbProcess').innerHTML = 'Processing...';
}

function fnOnProcessEnd() {
    document.getElementById('sbProcess').innerHTML = '';
}

// A client task the business layer names: the page's function of that name.
function FnExecuteTasks(strTaskName) {
    if (typeof window[strTaskName] == 'function') window[strTaskName]();
}

// The business layer's settings for a control: enabled, visible, read-only, its row hidden, cleared
// ("true"/"false"; empty leaves it as it is).
function FnTaskGroupsProp(strCtlId, strEnable, strVisible, strReadonly, strRowhide, strClearCtl) {
    var objCtl = document.getElementById(strCtlId);
    if (objCtl == null) return;
    if (strEnable != '') objCtl.disabled = strEnable == 'false';
    if (strVisible != '') objCtl.style.display = strVisible == 'false' ? 'none' : '';
    if (strReadonly != '') objCtl.readOnly = strReadonly == 'true';
    if (strRowhide != '') {
        var objRow = objCtl;
        while (objRow != null && objRow.tagName != 'TR') objRow = objRow.parentNode;
        if (objRow != null) objRow.style.display = strRowhide == 'true' ? 'none' : '';
    }
    if (strClearCtl == 'true') objCtl.value = '';
}

window.onload = function () {
    var strScrType = document.getElementById('HdnScrType').value;
    objTB.Build(strScrType);
    objTB.fnChangeTBBtn(strScrType);
};
