// WAPI: the program's calls into WhatsApp Web, on top of the page's window.Store. Each returns plain data
// (no functions, no cycles) and, where a callback is given, calls it with the same.
window.WAPI = (function (Store) {
    function wid(id) {
        var parts = id.split('@');
        return { server: parts[1], user: parts[0], _serialized: id };
    }

    function done(callback, value) {
        if (typeof callback === 'function') callback(value);
        return value;
    }

    function text(message) {
        return { type: 'chat', body: message };
    }

    return {
        isLoggedIn: function (callback) {
            return done(callback, !!Store.me);
        },
        getAllContacts: function (callback) {
            return done(callback, Store.contacts.map(function (c) {
                var id = wid(c.id);
                return { id: id, formattedName: c.name, isMe: c.id === Store.me, isUser: id.server === 'c.us' };
            }));
        },
        checkNumberStatus: function (id, callback) {
            return done(callback, { id: id, status: Store.isOnWhatsApp(id) ? 200 : 404 });
        },
        sendMessage: function (id, message, callback) {
            return done(callback, Store.send(id, text(message)));
        },
        getGroupParticipantIDs: function (id, callback) {
            var group = Store.contact(id);
            return done(callback, group && group.participants ? group.participants.slice() : []);
        },
        sendSeen: function (id) {
            Store.seen(id);
        },
        sendMessageToID: function (id, message) {
            return Store.send(id, text(message));
        },
        sendImage: function (dataUrl, id, filename, caption) {
            var mimetype = dataUrl.substring(5, dataUrl.indexOf(';'));
            return Store.send(id, {
                type: mimetype.indexOf('image/') === 0 ? 'image' : 'document', body: dataUrl,
                mimetype: mimetype, filename: filename, caption: caption
            });
        },
        sendImageAsSticker: function (base64, id) {
            return Store.send(id, { type: 'sticker', body: base64, mimetype: 'image/webp' });
        },
        getAllChatsWithNewMsg: function () {
            return Object.keys(Store.chats).map(function (id) { return Store.chats[id]; })
                .filter(function (chat) { return chat.unread > 0; })
                .map(function (chat) {
                    var received = chat.msgs.filter(function (m) { return !m.fromMe; });
                    return { id: wid(chat.id), lastReceivedKey: { _serialized: received[received.length - 1].id } };
                });
        },
        getMessageById: function (id) {
            var m = Store.message(id);
            return {
                id: m.id, body: m.body, self: m.fromMe ? 'out' : 'in',
                sender: { id: wid(m.from) }, chat: { id: wid(m.chat), contact: { id: wid(m.chat) } }
            };
        }
    };
})(window.Store);
