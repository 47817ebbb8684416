// Runs the grid's client script against the smallest fake document it needs.
const test = require('node:test');
const assert = require('node:assert');
const fs = require('node:fs');
const vm = require('node:vm');

// Header h1 owns rows r1 and r2, header h2 owns r3; each header's click calls ShowHideData as Bind wires it.
function load() {
    const el = {};
    for (const id of ['r1', 'r2', 'r3']) el[id] = { style: { display: '' } };
    const page = vm.createContext({ document: { getElementById: (id) => el[id] } });
    vm.runInContext(fs.readFileSync(__dirname + '/../src/CollapsibleDataGrid.js', 'utf8'), page);
    el.h1 = { innerHTML: '-', click() { page.ShowHideData(this, 'r1,r2,', '-', '+'); } };
    el.h2 = { innerHTML: '-', click() { page.ShowHideData(this, 'r3,', '-', '+'); } };
    const shown = () => ['r1', 'r2', 'r3'].map((id) => el[id].style.display).join('|');
    return { el, page, shown };
}

test('a header click folds only its own rows, a second click unfolds them', () => {
    const { el, shown } = load();
    el.h1.click();
    assert.deepStrictEqual([shown(), el.h1.innerHTML], ['none|none|', '+']);
    el.h1.click();
    assert.deepStrictEqual([shown(), el.h1.innerHTML], ['||', '-']);
});

test('CollapseAllData folds each named group and does nothing on an empty list', () => {
    const { el, page, shown } = load();
    page.CollapseAllData('');
    assert.strictEqual(shown(), '||');
    page.CollapseAllData('h1,h2,');
    assert.deepStrictEqual([shown(), el.h1.innerHTML, el.h2.innerHTML], ['none|none|none', '+', '+']);
});
