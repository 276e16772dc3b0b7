// Contact Management page: opens and closes the dialogs. Bound to the document, so the handlers
// keep working after UpdatePanel1's async postbacks render its content again.
$(document).on('click', '#addGrp', function () {
    $('#login-box1').show();
});

$(document).on('click', '#btnContactGroups', function () {
    $('#trGrp3').addClass('trGroups');
    $('#trGrp1,#trGrp2').removeClass('trGroups');
    $('#btnSaveConGroup').show();
    $('#login-box2').show();
});

$(document).on('click', '#btnCloseContacts', function () {
    $('#login-box1,#divdialogoverlay').hide();
});

$(document).on('click', '#btnCloseGroups', function () {
    $('#login-box2,#divdialogoverlay').hide();
});

$(document).on('click', '#imgViewSearch', function () {
    $('#PatientSearch').show();
    $('#SearchListDiv,#divdemmy').hide();
});

$(document).on('click', '#btnViewConGroup', function () {
    $('#trGrp3').removeClass('trGroups');
    $('#trGrp1,#trGrp2').addClass('trGroups');
    $('#btnSaveConGroup').hide();
});
