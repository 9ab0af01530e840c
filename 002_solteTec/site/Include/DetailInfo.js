// 商机联系信息的标签：seccardshow(n) 选中第 n 个标签，secBoard(n) 只显示 mainTable 的第 n 个 tbody
function seccardshow(n) {
    var cells = document.getElementById("secTable").rows[0].cells;
    for (var i = 1; i <= 3; i++) cells[2 * i - 2].className = i == n ? "cardshowSelected" : "cardshowNormal";
}
function secBoard(n) {
    var bodies = document.getElementById("mainTable").tBodies;
    for (var i = 0; i < bodies.length; i++) bodies[i].style.display = i == n ? "" : "none";
}
