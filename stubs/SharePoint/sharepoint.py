# Stand-in of a SharePoint site for the SharePoint activities (002): the Lists.asmx and
# Views.asmx SOAP operations they call (GetList, GetListItems with CAML Where/OrderBy and a row
# limit, UpdateListItems, AddAttachment, DeleteAttachment, GetViewCollection), plain GET and PUT
# of documents and attachments, and the _vti_aut/author.dll "remove documents" call.
# Lists, fields and views come from sharepoint.json; items, attachments and documents are kept
# in memory while the server runs. Usage: python3 sharepoint.py [port]   (127.0.0.1, default 8731)
import base64, json, os, sys, threading, uuid
import xml.etree.ElementTree as ET
from datetime import datetime, timezone
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import quote, unquote
from xml.sax.saxutils import escape, quoteattr

NS = "http://schemas.microsoft.com/sharepoint/soap/"
LOCK = threading.Lock()
with open(os.path.join(os.path.dirname(os.path.abspath(__file__)), "sharepoint.json")) as f:
    LISTS = json.load(f)
for name, lst in LISTS.items():
    lst.update(items={}, next=1, attachments={}, docs={})
    for v in lst["views"]:
        v["Name"] = "{%s}" % str(uuid.uuid5(uuid.NAMESPACE_URL, name + "/" + v["DisplayName"])).upper()


class Fault(Exception):
    pass


def local(tag):
    return tag.rsplit("}", 1)[-1]


def child(node, name):
    return next((c for c in node if local(c.tag) == name), None) if node is not None else None


def now():
    return datetime.now(timezone.utc).strftime("%Y-%m-%dT%H:%M:%SZ")


def parse_date(text):
    for fmt in ("%Y-%m-%dT%H:%M:%SZ", "%Y-%m-%dT%H:%M:%S", "%Y-%m-%d %H:%M:%S", "%Y-%m-%d"):
        try:
            return datetime.strptime(text.strip(), fmt)
        except ValueError:
            pass
    return None


def key(ftype, text, with_time=True):
    """Comparable form of a value as SharePoint compares a field of that type."""
    if ftype in ("Counter", "Number", "Integer", "Currency"):
        try:
            return (0, float(text))
        except ValueError:
            pass
    if ftype == "DateTime":
        d = parse_date(text)
        if d is not None:
            return (0, d if with_time else d.date())
    if ftype == "Boolean":
        return (0, "1" if text.strip().lower() in ("1", "true", "yes") else "0")
    return (1, text.casefold())


def field_type(lst, name):
    return next((f["Type"] for f in lst["fields"] if f["Name"].lower() == name.lower()), "Text")


def matches(lst, node, item):
    """Applies one CAML Where element to an item."""
    op = local(node.tag)
    if op in ("And", "Or"):
        if len(node) != 2:
            raise Fault("Cannot complete this action. %s takes two conditions." % op)
        results = [matches(lst, c, item) for c in node]
        return all(results) if op == "And" else any(results)
    name = child(node, "FieldRef").get("Name")
    actual = item.get(name, "")
    if op == "IsNull":
        return actual == ""
    if op == "IsNotNull":
        return actual != ""
    value = child(node, "Value")
    wanted = value.text or ""
    if op == "Contains":
        return wanted.casefold() in actual.casefold()
    if op == "BeginsWith":
        return actual.casefold().startswith(wanted.casefold())
    if actual == "":
        return op == "Neq"
    ftype = field_type(lst, name)
    with_time = (value.get("IncludeTimeValue") or "").upper() == "TRUE"
    a, b = key(ftype, actual, with_time), key(ftype, wanted, with_time)
    if a[0] != b[0]:
        a, b = (1, actual.casefold()), (1, wanted.casefold())
    return {"Eq": a == b, "Neq": a != b, "Gt": a > b, "Geq": a >= b, "Lt": a < b, "Leq": a <= b}[op]


def query_items(lst, where, order_by, limit):
    items = [it for it in lst["items"].values() if where is None or all(matches(lst, c, it) for c in where)]
    items.sort(key=lambda it: int(it["ID"]))
    for ref in reversed([c for c in (order_by if order_by is not None else []) if local(c.tag) == "FieldRef"]):
        name = ref.get("Name")
        items.sort(key=lambda it: (it.get(name, "") != "", key(field_type(lst, name), it.get(name, ""))),
                   reverse=(ref.get("Ascending") or "TRUE").upper() == "FALSE")
    return items[:limit] if limit > 0 else items


def find(node, name):
    return next((e for e in node.iter() if local(e.tag) == name), None) if node is not None else None


def row(lst, item):
    return "<z:row %s />" % " ".join("ows_%s=%s" % (k, quoteattr(v)) for k, v in item.items() if v != "")


def get_list(name):
    lst = next((l for n, l in LISTS.items() if n.lower() == (name or "").lower()), None)
    if lst is None:
        raise Fault("List does not exist.")
    return lst


def item_of(lst, item_id):
    item = lst["items"].get(str(item_id).strip())
    if item is None:
        raise Fault("Item does not exist. It may have been deleted by another user.")
    return item


def set_fields(lst, item, method):
    for fld in method:
        name, text = fld.get("Name"), fld.text or ""
        spec = next((f for f in lst["fields"] if f["Name"].lower() == (name or "").lower()), None)
        if spec is None:
            raise Fault("0x81020014", "One or more field types are not installed properly. Go to the list settings page to delete these fields.")
        if spec.get("ReadOnly") == "TRUE":
            continue
        if spec["Type"] == "Number" and text != "":
            try:
                float(text)
            except ValueError:
                raise Fault("0x81020014", "Invalid number value for field %s: %s" % (name, text))
        item[spec["Name"]] = text


def update_list_items(lst, batch):
    results = []
    for method in (m for m in batch.iter() if local(m.tag) == "Method"):
        cmd, mid = method.get("Cmd"), method.get("ID")
        try:
            if cmd == "New":
                item = {"ID": str(lst["next"]), "Created": now(), "Modified": now(), "Attachments": "0"}
                item.update((f["Name"], f["Default"]) for f in lst["fields"] if "Default" in f)
                set_fields(lst, item, method)
                lst["next"] += 1
                lst["items"][item["ID"]] = item
            else:
                ids = [f.text for f in method if f.get("Name") == "ID"]
                item = item_of(lst, ids[0] if ids else "")
                if cmd == "Delete":
                    del lst["items"][item["ID"]]
                    lst["attachments"].pop(item["ID"], None)
                else:
                    set_fields(lst, item, method)
                    item["Modified"] = now()
            results.append('<Result ID="%s,%s"><ErrorCode>0x00000000</ErrorCode><ID />%s</Result>'
                           % (mid, cmd, "" if cmd == "Delete" else row(lst, item)))
        except Fault as e:
            code, text = (e.args[0], e.args[1]) if len(e.args) > 1 else ("0x81020016", e.args[0])
            results.append('<Result ID="%s,%s"><ErrorCode>%s</ErrorCode><ErrorText>%s</ErrorText></Result>'
                           % (mid, cmd, code, escape(text)))
    return '<Results xmlns:z="#RowsetSchema">%s</Results>' % "".join(results)


def soap(op, p, host):
    """Answers one operation; p maps parameter names to their elements."""
    text = lambda n: (p[n].text or "") if n in p else ""
    lst = get_list(text("listName"))
    if op == "GetList":
        fields = ""
        for f in lst["fields"]:
            attrs = " ".join("%s=%s" % (k, quoteattr(v)) for k, v in f.items() if isinstance(v, str))
            inner = "".join("<CHOICE>%s</CHOICE>" % escape(c) for c in f.get("Choices", []))
            inner = ("<CHOICES>%s</CHOICES>" % inner if inner else "") + \
                    ("<Default>%s</Default>" % escape(f["Default"]) if "Default" in f else "")
            fields += "<Field %s>%s</Field>" % (attrs, inner)
        return '<List Title=%s ItemCount="%d"><Fields>%s</Fields></List>' % (
            quoteattr(text("listName")), len(lst["items"]), fields)
    if op == "GetViewCollection":
        return "<Views>%s</Views>" % "".join('<View Name="%s" DisplayName=%s DefaultView="%s" />' % (
            v["Name"], quoteattr(v["DisplayName"]), "TRUE" if i == 0 else "FALSE") for i, v in enumerate(lst["views"]))
    if op == "GetListItems":
        where, order_by = find(p.get("query"), "Where"), find(p.get("query"), "OrderBy")
        limit = int(text("rowLimit") or "0")
        view = next((v for v in lst["views"] if v["Name"].lower() == text("viewName").lower()), None)
        if text("viewName") and view is None:
            raise Fault("The specified view is invalid.")
        if view is not None:
            caml = ET.fromstring("<Query>%s</Query>" % view.get("Query", ""))
            if where is None and order_by is None:
                where, order_by = find(caml, "Where"), find(caml, "OrderBy")
            limit = limit or view.get("RowLimit", 0)
        items = query_items(lst, where, order_by, limit)
        return ('<listitems xmlns:s="uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882" xmlns:rs="urn:schemas-microsoft-com:rowset" '
                'xmlns:z="#RowsetSchema"><rs:data ItemCount="%d">%s</rs:data></listitems>'
                % (len(items), "".join(row(lst, it) for it in items)))
    if op == "UpdateListItems":
        return update_list_items(lst, p["updates"])
    item = item_of(lst, text("listItemID"))
    files = lst["attachments"].setdefault(item["ID"], {})
    if op == "AddAttachment":
        name = text("fileName")
        if name in files:
            raise Fault("The specified name is already in use.")
        files[name] = base64.b64decode(text("attachment"))
        item["Attachments"] = "1"
        return escape("Attachments/%s/%s" % (item["ID"], name))
    if op == "DeleteAttachment":
        name = unquote(text("url")).rstrip("/").rsplit("/", 1)[-1]
        if files.pop(name, None) is None:
            raise Fault("The attachment does not exist: " + text("url"))
        item["Attachments"] = "1" if files else "0"
        return None
    raise Fault("Operation %s is not supported by this stand-in." % op)


def locate(path):
    """(list, attachments dict or None, key) for a site-relative path."""
    parts = unquote(path.split("?")[0]).strip("/").split("/")
    lst = next((l for n, l in LISTS.items() if n.lower() == parts[0].lower()), None)
    if lst is None:
        return None, None, None
    if len(parts) == 4 and parts[1] == "Attachments" and not lst.get("library"):
        return lst, lst["attachments"].get(parts[2], {}), parts[3]
    return lst, None, "/".join(parts)


def remove_document(rel):
    lst, att, path = locate(rel)
    if lst is None or att is not None or path not in lst["docs"]:
        return False
    del lst["docs"][path]
    for it in list(lst["items"].values()):
        if it.get("FileRef") == path:
            del lst["items"][it["ID"]]
    return True


class Handler(BaseHTTPRequestHandler):
    def reply(self, status, body, ctype="text/xml; charset=utf-8"):
        data = body.encode("utf-8") if isinstance(body, str) else body
        self.send_response(status)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def body(self):
        return self.rfile.read(int(self.headers.get("Content-Length") or 0))

    def do_GET(self):
        with LOCK:
            lst, att, name = locate(self.path)
            data = None if lst is None else (att or {}).get(name) if att is not None else lst["docs"].get(name)
        if self.path == "/":
            self.reply(200, "SharePoint stand-in", "text/plain")
        elif data is None:
            self.reply(404, "404 NOT FOUND", "text/plain")
        else:
            self.reply(200, data, "application/octet-stream")

    def do_PUT(self):
        data = self.body()
        with LOCK:
            lst, att, path = locate(self.path)
            if lst is None or not lst.get("library") or "/" not in path:
                return self.reply(409, "The folder does not exist.", "text/plain")
            new = path not in lst["docs"]
            lst["docs"][path] = data
            item = next((it for it in lst["items"].values() if it.get("FileRef") == path), None)
            if item is None:
                item = {"ID": str(lst["next"]), "Created": now()}
                lst["next"] += 1
                lst["items"][item["ID"]] = item
            item.update(Modified=now(), FileRef=path, FileLeafRef=path.rsplit("/", 1)[-1],
                        EncodedAbsUrl="http://%s/%s" % (self.headers["Host"], quote(path)))
        self.reply(201 if new else 200, "", "text/plain")

    def do_POST(self):
        body = self.body()
        path = self.path.split("?")[0].lower()
        if path == "/_vti_bin/_vti_aut/author.dll":
            return self.author(body.decode("utf-8"))
        if path not in ("/_vti_bin/lists.asmx", "/_vti_bin/views.asmx"):
            return self.reply(404, "404 NOT FOUND", "text/plain")
        try:
            envelope = ET.fromstring(body)
            request = list(child(envelope, "Body"))[0]
            op = local(request.tag)
            with LOCK:
                result = soap(op, {local(c.tag): c for c in request}, self.headers["Host"])
            inner = "" if result is None else "<%sResult>%s</%sResult>" % (op, result, op)
            self.reply(200, '<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">'
                            '<soap:Body><%sResponse xmlns="%s">%s</%sResponse></soap:Body></soap:Envelope>' % (op, NS, inner, op))
        except Fault as e:
            self.reply(500, '<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">'
                            "<soap:Body><soap:Fault><faultcode>soap:Server</faultcode><faultstring>Exception of type "
                            "'Microsoft.SharePoint.SoapServer.SoapServerException' was thrown.</faultstring><detail>"
                            '<errorstring xmlns="%s">%s</errorstring></detail></soap:Fault></soap:Body></soap:Envelope>'
                            % (NS, escape(e.args[-1])))

    def author(self, body):
        """FrontPage RPC "remove documents": url_list=[a;b] of site-relative urls."""
        fields = dict(p.split("=", 1) for p in body.split("&") if "=" in p)
        method = unquote(fields.get("method", "").replace("+", " "))
        raw = fields.get("url_list", "[]").replace("%5B", "[").replace("%5D", "]").replace("%3B", ";")
        urls = [u for u in raw.strip("[]").split(";") if u]
        with LOCK:
            missing = [u for u in urls if not method.startswith("remove documents") or not remove_document(u)]
        head = "<html><head><title>vermeer RPC packet</title></head>\n<body>\n<p>method=%s\n" % method
        if missing or not urls:
            text = head + "<p>status=\n<ul>\n<li>status=589826\n<li>osstatus=0\n<li>msg=The file %s does not exist.\n</ul>\n" % (
                ";".join(missing))
        else:
            text = head + "<p>message=successfully removed documents\n<p>removed_docs=\n<ul>\n" + "".join(
                "<ul>\n<li>document_name=%s\n</ul>\n" % u for u in urls) + "</ul>\n<p>removed_dirs=\n<ul>\n</ul>\n"
        self.reply(200, text + "</body>\n</html>\n", "application/x-vermeer-rpc")

    def log_message(self, *args):
        pass


if __name__ == "__main__":
    ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1]) if len(sys.argv) > 1 else 8731), Handler).serve_forever()
