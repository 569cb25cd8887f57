// Stand-in for WhatsApp Web (web.whatsapp.com), which cannot be reached here. An account that is logged in
// at load, its contacts and groups, the numbers that are on WhatsApp, and a few unread incoming messages.
// window.Store holds the chats, contacts and messages and does the work; document is the little of the
// DOM that the program reads: the logged-in layout's class and the text of the chats.
(function () {
    var me = '15550000000@c.us';
    var onWhatsApp = ['15550000000', '15551111111', '15552222222', '15553333333'];
    var contacts = [
        { id: me, name: 'Me' },
        { id: '15551111111@c.us', name: 'Alice' },
        { id: '15552222222@c.us', name: 'Bob' },
        { id: '15553333333@c.us', name: 'Carol' },
        { id: '120363000000001@g.us', name: 'Family', participants: [me, '15551111111@c.us', '15552222222@c.us'] },
        { id: '120363000000002@g.us', name: 'Work', participants: [me, '15553333333@c.us'] }
    ];
    var chats = {};
    var messages = {};

    function key() {
        var s = '';
        for (var i = 0; i < 20; i++) s += '0123456789ABCDEF'.charAt(Math.floor(Math.random() * 16));
        return s;
    }

    var Store = window.Store = {
        me: me,
        contacts: contacts,
        chats: chats,
        contact: function (id) {
            return contacts.filter(function (c) { return c.id === id; })[0];
        },
        isOnWhatsApp: function (id) {
            return id.indexOf('@g.us') > 0 ? !!Store.contact(id) : onWhatsApp.indexOf(id.split('@')[0]) >= 0;
        },
        chat: function (id) {
            if (!chats[id]) chats[id] = { id: id, msgs: [], unread: 0 };
            return chats[id];
        },
        add: function (chatId, from, fromMe, msg) {
            var chat = Store.chat(chatId);
            msg.id = (fromMe ? 'true_' : 'false_') + chatId + '_' + key();
            msg.chat = chatId;
            msg.from = from;
            msg.fromMe = fromMe;
            chat.msgs.push(msg);
            messages[msg.id] = msg;
            if (!fromMe) chat.unread++;
            return msg;
        },
        // Sends msg ({type, body, mimetype, filename, caption}); false when the number is not on WhatsApp.
        send: function (to, msg) {
            if (!Store.isOnWhatsApp(to)) return false;
            Store.add(to, me, true, msg);
            return true;
        },
        // A message that arrives from the network; in a group chat the sender is given third.
        receive: function (from, body, sender) {
            return Store.add(from, sender || from, false, { type: 'chat', body: body }).id;
        },
        seen: function (id) {
            Store.chat(id).unread = 0;
        },
        message: function (id) {
            return messages[id];
        }
    };

    function line(m) {
        var text = m.type === 'chat' ? m.body : '[' + m.type + (m.filename ? ' ' + m.filename : '') + ']' + (m.caption ? ' ' + m.caption : '');
        return (m.fromMe ? '  > ' : '  < ') + text;
    }

    window.document = {
        getElementsByClassName: function (name) {
            return name === 'chat-list' && Store.me ? [{ className: name }] : [];
        },
        body: {
            get innerText() {
                return Object.keys(chats).map(function (id) {
                    var c = Store.contact(id);
                    return (c ? c.name : id) + ' (' + id + ')\n' + chats[id].msgs.map(line).join('\n');
                }).join('\n\n');
            }
        }
    };

    Store.receive('15551111111@c.us', 'Hello, is the shop open today?');
    Store.receive('15552222222@c.us', 'price');
    Store.receive('120363000000001@g.us', 'Dinner at eight', '15551111111@c.us');
})();
